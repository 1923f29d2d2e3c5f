-- Stand-in for SQL Server: procedure sp_BrisiVelicSkala @Sifra_VelSkala (BazaVelicSkala.ParamBrisi,
-- a-def-serii-t): deletes the size scale of that code (its sizes go through sp_BrisiVelicSkalaStav).
DELETE FROM VelicSkala WHERE Sifra_VelSkala = rtrim(@Sifra_VelSkala);
