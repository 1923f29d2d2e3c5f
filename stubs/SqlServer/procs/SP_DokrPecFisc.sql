-- Stand-in for SQL Server: procedure SP_DokrPecFisc @sifra_oe, @sifra_dok, @broj_dok, @pec_fisc
-- OUTPUT (IzvFiscPrn.KolkuPatiIspecaten): how many times the document went to the fiscal printer.
SELECT COALESCE((SELECT Pec_Fisc FROM Dokr WHERE Sifra_oe = @sifra_oe AND Sifra_dok = @sifra_dok AND Broj_dok = @broj_dok), 0) AS pec_fisc;
