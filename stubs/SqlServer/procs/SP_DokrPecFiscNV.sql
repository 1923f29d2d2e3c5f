-- Stand-in for SQL Server: procedure SP_DokrPecFiscNV @sifra_oe, @sifra_dok, @broj_dok, @pec_fisc
-- (IzvFiscPrn.OznaciIspecaten): stores how many times the document went to the fiscal printer.
UPDATE Dokr SET Pec_Fisc = @pec_fisc WHERE Sifra_oe = @sifra_oe AND Sifra_dok = @sifra_dok AND Broj_dok = @broj_dok;
