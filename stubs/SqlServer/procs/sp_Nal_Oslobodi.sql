-- Stand-in for SQL Server: procedure sp_Nal_Oslobodi @Sifra_Nal, @Broj_Nal (SrvGlk.Oslobodi_Nalog):
-- the journal is free for other screens again.
UPDATE Nalozi SET Zafaten = 'N' WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND Broj_Nal = CAST(@Broj_Nal AS INTEGER);
