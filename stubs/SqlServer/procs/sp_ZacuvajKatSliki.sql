-- Stand-in for SQL Server: procedure sp_ZacuvajKatSliki @Sifra_Art, @SlikaArt, @ImeFile, @VerSlika:
-- the article's picture, in place of the one it had.
DELETE FROM KatSliki WHERE Sifra_Art = @Sifra_Art;
INSERT INTO KatSliki (Sifra_Art, SlikaArt, ImeFile, VerSlika) VALUES (@Sifra_Art, @SlikaArt, @ImeFile, @VerSlika);
