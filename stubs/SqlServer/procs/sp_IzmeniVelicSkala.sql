-- Stand-in for SQL Server: procedure sp_IzmeniVelicSkala @Sifra_VelSkala, @Ime_VelSkala
-- (BazaVelicSkala.ParamIzm, a-def-serii-t): the new name of the size scale of that code.
UPDATE VelicSkala SET Ime_VelSkala = @Ime_VelSkala WHERE Sifra_VelSkala = rtrim(@Sifra_VelSkala);
