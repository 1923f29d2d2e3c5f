-- Stand-in for SQL Server: procedure sp_ZacuvajVelicSkala @Sifra_VelSkala, @Ime_VelSkala
-- (BazaVelicSkala.ParamNov, a-def-serii-t): a new size scale.
INSERT INTO VelicSkala (Sifra_VelSkala, Ime_VelSkala) VALUES (rtrim(@Sifra_VelSkala), @Ime_VelSkala);
