-- Stand-in for SQL Server: procedure sp_BrisiKatPrior_VidObj @Sifra_Art (BazaArtikl, a-katart
-- unless Konfig katprior_vidobj is N: before the checked kinds are stored again, and with the
-- article's delete): the article's kinds of points of sale go.
DELETE FROM KatPrior_VidObj WHERE Sifra_Art = @Sifra_Art;
