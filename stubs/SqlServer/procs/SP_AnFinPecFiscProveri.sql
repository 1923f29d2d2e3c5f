-- Stand-in for SQL Server: procedure SP_AnFinPecFiscProveri @AnId, @pec_fisc OUTPUT (a-gknal's fiscal
-- receipt of a journal item on the accounts Konfig names; IzvFiscPrn.KolkuPatiIspecatenAnFin): how
-- many times the item (ANFINDOK) went to the fiscal printer.
SELECT COALESCE((SELECT Pec_Fisc FROM ANFINDOK WHERE AnID = @AnId), 0) AS pec_fisc;
