-- Stand-in for SQL Server: procedure sp_PodigniAsortiman @Sifra_Asort: one assortment, the top level of
-- the articles' hierarchy (a-asortiman, BazaAsortiman).
SELECT * FROM Asortiman WHERE (@Sifra_Asort IS NULL OR Sifra_Asort = CAST(@Sifra_Asort AS INTEGER));
