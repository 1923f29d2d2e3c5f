-- Stand-in for SQL Server: procedure sp_PostaviDokNeispecFisk @Sifra_OE, @Sifra_Dok, @Broj_Dok
-- (IzvMater.ProdKontrNaracPoBoi.vb OtvFiscDok; a-ispfakt "Otv fisc dok"): marks document @Sifra_OE / @Sifra_Dok /
-- @Broj_Dok as not printed on the fiscal printer (Dokr.Pec_Fisc back to 0), so that it can be printed
-- there again.
UPDATE Dokr SET Pec_Fisc = 0 WHERE Sifra_oe = @Sifra_OE AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok;
