-- Stand-in for SQL Server: procedure sp_SmeniBrNal @Sifra_NalOd, @Sifra_NalVo, @BrOd, @BrVo
-- (ObrSmeniBrNal, a-smenibrnal): renumbers journal @Sifra_NalOd/@BrOd as @Sifra_NalVo/@BrVo,
-- with its postings and the documents posted in it.
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal, Sts_Kniz, Broj_Rek, VleguvaVoRekap, Zafaten)
SELECT CAST(@Sifra_NalVo AS INTEGER), CAST(@BrVo AS INTEGER), Datum_Nal, Sts_Kniz, Broj_Rek, VleguvaVoRekap, 'N' FROM Nalozi
WHERE Sifra_Nal = CAST(@Sifra_NalOd AS INTEGER) AND Broj_Nal = CAST(@BrOd AS INTEGER)
  AND NOT EXISTS (SELECT 1 FROM Nalozi WHERE Sifra_Nal = CAST(@Sifra_NalVo AS INTEGER) AND Broj_Nal = CAST(@BrVo AS INTEGER));
DELETE FROM Nalozi WHERE Sifra_Nal = CAST(@Sifra_NalOd AS INTEGER) AND Broj_Nal = CAST(@BrOd AS INTEGER)
  AND NOT (CAST(@Sifra_NalOd AS INTEGER) = CAST(@Sifra_NalVo AS INTEGER) AND CAST(@BrOd AS INTEGER) = CAST(@BrVo AS INTEGER));
UPDATE GStav SET Sifra_Nal = CAST(@Sifra_NalVo AS INTEGER), Broj_Nal = CAST(@BrVo AS INTEGER)
WHERE Sifra_Nal = CAST(@Sifra_NalOd AS INTEGER) AND Broj_Nal = CAST(@BrOd AS INTEGER);
UPDATE ANFINDOK SET Sifra_Nal = CAST(@Sifra_NalVo AS INTEGER), Broj_Nal = CAST(@BrVo AS INTEGER)
WHERE Sifra_Nal = CAST(@Sifra_NalOd AS INTEGER) AND Broj_Nal = CAST(@BrOd AS INTEGER);
UPDATE Dokr SET Sifra_nal = CAST(@Sifra_NalVo AS INTEGER), Broj_nal = CAST(@BrVo AS INTEGER)
WHERE Sifra_nal = CAST(@Sifra_NalOd AS INTEGER) AND Broj_nal = CAST(@BrOd AS INTEGER);
