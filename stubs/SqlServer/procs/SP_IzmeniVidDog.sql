-- Stand-in for SQL Server: procedure SP_IzmeniVidDog @Sifra_VidDog, @Ime_VidDog
-- (BazaVidDog.ParamIzm, a-viddog): the new name of the kind of contract of that code.
UPDATE VidDog SET Ime_VidDog = @Ime_VidDog WHERE Sifra_VidDog = @Sifra_VidDog;
