-- Stand-in for SQL Server: procedure sp_BrisiKatSliki @Sifra_Art: the article's picture goes.
DELETE FROM KatSliki WHERE Sifra_Art = @Sifra_Art;
