-- Stand-in for SQL Server: procedure sp_Promeni_Kup_Dok (FiskKS.PostaviKupDok, the fiscal print of a
-- document with Konfig sifra_kup_fisc set, when the user agrees): the document @Sifra_Oe/@Sifra_Dok/
-- @Broj_DOk takes the buyer @Postavi_Sifra_Kup.
UPDATE Dokr SET Sifra_Kup = @Postavi_Sifra_Kup
WHERE Sifra_oe = @Sifra_Oe AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_DOk;
