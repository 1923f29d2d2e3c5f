-- Stand-in for SQL Server: procedure sp_PodigniKupZaDeklArt @Sifra_Art, @Ozn (BazaDeklArt.PodigniDodatno,
-- a-devnar with Konfig dalideklart D): the buyers the article's declaration is for, with their names.
SELECT d.Sifra_Kup, k.ImeKup FROM DeklArtKup d LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE d.Sifra_Art = @Sifra_Art AND d.Ozn = @Ozn ORDER BY d.Sifra_Kup;
