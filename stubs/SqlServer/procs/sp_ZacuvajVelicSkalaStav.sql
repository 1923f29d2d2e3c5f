-- Stand-in for SQL Server: procedure sp_ZacuvajVelicSkalaStav @Sifra_VelSkala, @RbrVoSkala,
-- @Sifra_Velic (BazaVelicSkala.CistoDodatnoNov, a-def-serii-t): one size of the scale at its place.
INSERT INTO VelicSkalaStav (Sifra_VelSkala, RbrVoSkala, Sifra_Velic) VALUES (rtrim(@Sifra_VelSkala), @RbrVoSkala, @Sifra_Velic);
