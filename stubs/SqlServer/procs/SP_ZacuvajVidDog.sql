-- Stand-in for SQL Server: procedure SP_ZacuvajVidDog @Sifra_VidDog, @Ime_VidDog
-- (BazaVidDog.ParamNov, a-viddog): a new kind of contract.
INSERT INTO VidDog (Sifra_VidDog, Ime_VidDog) VALUES (@Sifra_VidDog, @Ime_VidDog);
