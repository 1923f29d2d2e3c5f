-- Stand-in for SQL Server: procedure sp_BrisiKatArt @Sifra_Art: deletes the article (its barcodes
-- and characteristics go before, through sp_BrisiABarKod and sp_BrisiKatKarakt).
DELETE FROM KatArt WHERE Sifra_Art = @Sifra_Art;
