-- Stand-in for SQL Server: procedure sp_PodigniKatSliki @Sifra_Art: the article's picture and its
-- version (BazaArtikl.PodigniSlika); no row when it has none.
SELECT SlikaArt, ImeFile, VerSlika FROM KatSliki WHERE Sifra_Art = @Sifra_Art;
