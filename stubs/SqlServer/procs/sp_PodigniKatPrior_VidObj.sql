-- Stand-in for SQL Server: procedure sp_PodigniKatPrior_VidObj @Sifra_Art (BazaArtikl, a-katart
-- unless Konfig katprior_vidobj is N): the kinds of points of sale the article has priority for.
SELECT Sifra_VPJ FROM KatPrior_VidObj WHERE Sifra_Art = @Sifra_Art ORDER BY Sifra_VPJ;
