-- Stand-in for SQL Server: procedure sp_Daj_ImaKomSodrzEd_Art @Sifra_Art, @ImaKomerc OUTPUT,
-- @SodrziEd OUTPUT (UnvMater.SodrziEdArt; BazaDokr copying service items, Konfig
-- kopirajuslstavki D): the article's pack size and the units it contains (KatArt.imakomerc,
-- SodrziEd), 0 for an unknown article.
SELECT COALESCE(MAX(CAST(imakomerc AS INTEGER)), 0) AS ImaKomerc, COALESCE(MAX(SodrziEd), 0) AS SodrziEd
FROM KatArt WHERE Sifra_Art = @Sifra_Art;
