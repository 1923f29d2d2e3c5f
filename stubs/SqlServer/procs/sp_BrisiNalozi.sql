-- Stand-in for SQL Server: procedure sp_BrisiNalozi @Sifra_Nal, @Broj_Nal, a journal deleted
-- (a-nalogotv, BazaNalozi.ParamBrisi).
DELETE FROM Nalozi WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND Broj_Nal = CAST(@Broj_Nal AS INTEGER);
