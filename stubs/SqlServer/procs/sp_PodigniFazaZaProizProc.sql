-- Stand-in for SQL Server: procedure sp_PodigniFazaZaProizProc @Sifra_PProces, @Sifra_PFAZA, the order
-- of a phase in a process (a-rabnal-pp-fazi); no row when the process has no such phase.
SELECT RbrFaza FROM ProizProcesFazi WHERE Sifra_PProces = @Sifra_PProces AND Sifra_PFaza = @Sifra_PFAZA;
