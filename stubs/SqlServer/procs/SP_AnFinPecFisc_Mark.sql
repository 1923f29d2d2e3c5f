-- Stand-in for SQL Server: procedure SP_AnFinPecFisc_Mark @AnId, @pec_fisc (a-gknal, after the fiscal
-- receipt of a journal item is printed; IzvFiscPrn.OznaciIspecatenAnFin): keeps on the item
-- (ANFINDOK) how many times it went to the fiscal printer.
UPDATE ANFINDOK SET Pec_Fisc = @pec_fisc WHERE AnID = @AnId;
