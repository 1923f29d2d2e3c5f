-- Stand-in for SQL Server: procedure SP_Daj_ImaKomerc_Art @Sifra_Art, @ImaKomerc OUTPUT
-- (UnvMater.ImaKomercArt; a-matdok's and the orders' items, the packs of an article): the
-- article's pack size, KatArt.imakomerc (0 for an unknown article).
SELECT COALESCE((SELECT CAST(imakomerc AS INTEGER) FROM KatArt WHERE Sifra_Art = @Sifra_Art), 0) AS ImaKomerc;
