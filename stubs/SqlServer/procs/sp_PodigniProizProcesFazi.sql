-- Stand-in for SQL Server: procedure sp_PodigniProizProcesFazi, a process's phases in their order
-- with the phases' names (a-proizprocesfazi, BazaProizProcesFazi); no row when none is stored.
SELECT p.Sifra_PProces, p.RbrFaza, p.Sifra_PFaza, f.Ime_PFaza, p.DodOpisFaza, p.Sifra_Faza_Kalo1, p.ImeKalo1,
    p.Sifra_Faza_Kalo2, p.ImeKalo2, p.Sifra_PFaza_Priem, p.Sifra_PFaza_Treb
FROM ProizProcesFazi p LEFT JOIN ProizFazi f ON f.Sifra_PFaza = p.Sifra_PFaza
WHERE p.Sifra_PProces = @Sifra_PProces ORDER BY p.RbrFaza;
