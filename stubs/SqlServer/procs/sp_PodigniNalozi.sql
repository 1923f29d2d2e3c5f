-- Stand-in for SQL Server: procedure sp_PodigniNalozi @Sifra_Nal, @Broj_Nal (BazaNalozi,
-- BazaGKNal): the journal.
SELECT Sifra_Nal, Broj_Nal AS Broj_nal, Datum_Nal, Sts_Kniz, Broj_Rek AS Broj_rek, VleguvaVoRekap, '' AS PredlDatNaDok, Zafaten
FROM Nalozi WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND Broj_Nal = CAST(@Broj_Nal AS INTEGER);
