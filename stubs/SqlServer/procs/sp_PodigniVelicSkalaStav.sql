-- Stand-in for SQL Server: procedure sp_PodigniVelicSkalaStav @Sifra_VelSkala
-- (BazaVelicSkala.PodigniDodatno, a-def-serii-t): the sizes of that scale in their order, with each
-- size's name from Velicina.
SELECT s.RbrVoSkala, s.Sifra_Velic, COALESCE(v.ImeVelic, '') AS ImeVelic
FROM VelicSkalaStav s LEFT JOIN Velicina v ON v.Sifra_Velic = s.Sifra_Velic
WHERE s.Sifra_VelSkala = rtrim(@Sifra_VelSkala) ORDER BY s.RbrVoSkala;
