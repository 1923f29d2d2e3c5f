-- Stand-in for SQL Server: procedure sp_mark_0_pec_dok @Sifra_Oe, @Sifra_Dok, @Broj_Dok (UnvMater;
-- a-matdok with Konfig Mark_0_Vo_Pec_Dok D, after printing a stored document the user marks it for
-- printing again): the document counts as not yet sent to the fiscal printer (Dokr.Pec_Fisc 0).
UPDATE Dokr SET Pec_Fisc = 0 WHERE Sifra_oe = @Sifra_Oe AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok;
