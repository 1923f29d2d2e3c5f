-- Stand-in for SQL Server: procedure sp_PregledVelicSkala (IzvMatic.PreglVelicSkala, a-def-serii-t's
-- Pregled): every size scale of VelicSkala with its sizes in their order (names from Velicina); a
-- scale without sizes shows once.
SELECT k.Sifra_VelSkala, k.Ime_VelSkala, s.RbrVoSkala, s.Sifra_Velic, v.ImeVelic
FROM VelicSkala k LEFT JOIN VelicSkalaStav s ON s.Sifra_VelSkala = k.Sifra_VelSkala
LEFT JOIN Velicina v ON v.Sifra_Velic = s.Sifra_Velic
ORDER BY k.Sifra_VelSkala, s.RbrVoSkala;
