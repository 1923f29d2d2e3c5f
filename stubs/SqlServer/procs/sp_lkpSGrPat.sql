-- Stand-in for SQL Server: procedure sp_lkpSGrPat @Sif_GrPat (BazaGrPat.PodigniDodatno): the sales
-- reps of a group of reps (SGrPat), by code.
SELECT Sifra_Pat FROM SGrPat WHERE Sif_GrPat = @Sif_GrPat ORDER BY Sifra_Pat;
