-- Stand-in for SQL Server: procedure sp_BrisiKatKarakt @Sifra_Art: the article's characteristics go.
DELETE FROM KatKarakt WHERE Sifra_Art = @Sifra_Art;
