-- Stand-in for SQL Server: procedure sp_Nal_Chk_I_Zaf @Sifra_Nal, @Broj_Nal, @StatZafaten OUTPUT
-- (SrvGlk.Proveri_I_Zafati_Nalog): X when there is no such journal, D when another screen
-- holds it, otherwise N, and the journal is held (Zafaten D) until sp_Nal_Oslobodi.
SELECT CASE WHEN NOT EXISTS (SELECT 1 FROM Nalozi WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND Broj_Nal = CAST(@Broj_Nal AS INTEGER)) THEN 'X'
            WHEN EXISTS (SELECT 1 FROM Nalozi WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND Broj_Nal = CAST(@Broj_Nal AS INTEGER) AND Zafaten = 'D') THEN 'D'
            ELSE 'N' END AS StatZafaten;
UPDATE Nalozi SET Zafaten = 'D' WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND Broj_Nal = CAST(@Broj_Nal AS INTEGER);
