-- Stand-in for SQL Server: procedure sp_AvtKontPrimZaGrDok @Sif_GrDok (obrKniz.OdrSifNal): the
-- receiving groups of units the document group's automatic accounting rules name (none when the
-- rules hold for any receiver).
SELECT DISTINCT Sif_GrOrg_Prima
FROM AvtKont
WHERE Sif_GrDok = @Sif_GrDok AND IFNULL(Sif_GrOrg_Prima, '') <> ''
ORDER BY Sif_GrOrg_Prima;
