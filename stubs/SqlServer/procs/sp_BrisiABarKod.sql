-- Stand-in for SQL Server: procedure sp_BrisiABarKod @Sifra_Art: the article's barcodes go (before
-- a change writes them again, and with the article).
DELETE FROM ABARKOD WHERE Sifra_Art = @Sifra_Art;
