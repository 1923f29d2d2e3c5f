-- Stand-in for SQL Server: procedure sp_BrisiProizProcesFazi, all phases of a process
-- (a-proizprocesfazi, BazaProizProcesFazi).
DELETE FROM ProizProcesFazi WHERE Sifra_PProces = @Sifra_PProces;
