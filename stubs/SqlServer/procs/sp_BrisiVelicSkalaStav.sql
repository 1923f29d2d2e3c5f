-- Stand-in for SQL Server: procedure sp_BrisiVelicSkalaStav @Sifra_VelSkala (BazaVelicSkala.DodBrs,
-- a-def-serii-t: before a changed scale's sizes are written again, and on delete): removes every
-- size of that scale.
DELETE FROM VelicSkalaStav WHERE Sifra_VelSkala = rtrim(@Sifra_VelSkala);
