-- Stand-in for SQL Server: procedure sp_PodigniFaziZaProc @Sifra_PProces, a process's phases in their
-- order with their names (a-rabnal-pp-fazi's list of phases; a-proizprocesfazi keeps them).
SELECT p.Sifra_PFaza AS sifra_pfaza, f.Ime_PFaza AS ime_pfaza FROM ProizProcesFazi p LEFT JOIN ProizFazi f ON f.Sifra_PFaza = p.Sifra_PFaza
WHERE p.Sifra_PProces = @Sifra_PProces ORDER BY p.RbrFaza;
