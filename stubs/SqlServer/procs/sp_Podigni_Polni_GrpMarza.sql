-- Stand-in for SQL Server: procedure sp_Podigni_Polni_GrpMarza (BazaGrpMarza.SmestiMarzi): every
-- active group of organizational units with the margin group's margin there (0 when it has none).
SELECT g.Sif_GrOrg, g.Ime_GrOrg, COALESCE(m.Proc_Marza, 0) AS Proc_Marza
FROM GrOrg g LEFT JOIN GrpMarza m ON m.Sif_GrOrg = g.Sif_GrOrg AND m.Grupa_Marza = @Grupa_Marza
WHERE COALESCE(g.Aktivna, 'D') = 'D'
ORDER BY g.Sif_GrOrg;
