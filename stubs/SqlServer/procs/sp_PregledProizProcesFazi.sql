-- Stand-in for SQL Server: procedure sp_PregledProizProcesFazi (a-proizprocesfazi, MaskProizProcesFazi's
-- Pregled button, IzvMatic.PreglProizProcesFazi): each production process (ProizProces) with its phases
-- in order (ProizProcesFazi, names from ProizFazi), their description and waste phases.
SELECT f.Sifra_PProces, COALESCE(p.Ime_PProces, '') AS Ime_PProces, f.RbrFaza, f.Sifra_PFaza, COALESCE(z.Ime_PFaza, '') AS Ime_PFaza,
       f.DodOpisFaza, f.Sifra_Faza_Kalo1, f.ImeKalo1, f.Sifra_Faza_Kalo2, f.ImeKalo2
FROM ProizProcesFazi f
LEFT JOIN ProizProces p ON p.Sifra_PProces = f.Sifra_PProces
LEFT JOIN ProizFazi z ON z.Sifra_PFaza = f.Sifra_PFaza
ORDER BY f.Sifra_PProces, f.RbrFaza;
