-- Stand-in for SQL Server: procedure sp_AvtKontZaGrDok @Sif_GrDok, @Sifra_OE, @Sif_GrOrg
-- (obrKniz.OdrSifNal): the groups of units that have automatic accounting rules (AvtKont) for the
-- document group, only those holding unit @Sifra_OE or equal to @Sif_GrOrg when given.
SELECT DISTINCT a.Sif_GrOrg
FROM AvtKont a
WHERE a.Sif_GrDok = @Sif_GrDok AND (@Sif_GrOrg IS NULL OR a.Sif_GrOrg = @Sif_GrOrg)
  AND (@Sifra_OE IS NULL OR EXISTS (SELECT 1 FROM SGrOrg s WHERE s.Sif_GrOrg = a.Sif_GrOrg AND s.Sifra_OE = CAST(@Sifra_OE AS INTEGER)))
ORDER BY a.Sif_GrOrg;
