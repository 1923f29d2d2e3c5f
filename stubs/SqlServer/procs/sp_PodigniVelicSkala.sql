-- Stand-in for SQL Server: procedure sp_PodigniVelicSkala @Sifra_VelSkala (BazaVelicSkala.ParamPodigni,
-- a-def-serii-t): the size scale of that code from VelicSkala.
SELECT Sifra_VelSkala, Ime_VelSkala FROM VelicSkala WHERE Sifra_VelSkala = rtrim(@Sifra_VelSkala);
