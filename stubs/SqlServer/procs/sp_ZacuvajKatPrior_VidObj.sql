-- Stand-in for SQL Server: procedure sp_ZacuvajKatPrior_VidObj @Sifra_Art, @Sifra_VPJ (BazaArtikl,
-- a-katart with Konfig katprior_vidobj D: each kind of point of sale checked in the list): stores it.
INSERT INTO KatPrior_VidObj (Sifra_Art, Sifra_VPJ) VALUES (@Sifra_Art, @Sifra_VPJ);
