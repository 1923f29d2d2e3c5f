-- Stand-in for SQL Server: procedure sp_ProveriNalog @Sifra_Nal, @Broj_Nal, @Status OUTPUT
-- (ObrSmeniBrNal, a-smenibrnal): 'D' when the journal is posted (closed).
SELECT COALESCE((SELECT Sts_Kniz FROM Nalozi WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND Broj_Nal = CAST(@Broj_Nal AS INTEGER)), '') AS Status;
