-- Stand-in for SQL Server: procedure sp_ProveriNalog1 @Sifra_NalOd, @Broj_NalOd, @Sifra_NalVo,
-- @Broj_NalVo, @Status OUTPUT (ObrSmeniBrNal, a-smenibrnal): of the journal the postings are to
-- move to, 'D' when it is posted, 'K' when it has postings of its own, '' otherwise.
SELECT CASE WHEN EXISTS (SELECT 1 FROM Nalozi WHERE Sifra_Nal = CAST(@Sifra_NalVo AS INTEGER) AND Broj_Nal = CAST(@Broj_NalVo AS INTEGER) AND Sts_Kniz = 'D') THEN 'D'
            WHEN EXISTS (SELECT 1 FROM GStav WHERE Sifra_Nal = CAST(@Sifra_NalVo AS INTEGER) AND Broj_Nal = CAST(@Broj_NalVo AS INTEGER)) THEN 'K'
            ELSE '' END AS Status;
