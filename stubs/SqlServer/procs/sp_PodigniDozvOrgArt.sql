-- Stand-in for SQL Server: procedure sp_PodigniDozvOrgArt @Sif_GrOrg, @Tip_DozvOrgArt (BazaDozvOrgArt;
-- the program also calls it sp_PodigniDozvorgArt, the same name to SQL Server): of a group of
-- units, every article group (GR) or subgroup (PODG) with Dozv 'D' where the group may work with
-- it, or its code ranges (SIF); Sif_GrOrg tells the record is there.
SELECT o.Sif_GrOrg, g.Sifra_Gr, '' AS Sifra_Podg, '' AS Sifra_Sini, '' AS Sifra_Od, '' AS Sifra_Do, '' AS ImeDo, g.Ime_Gr AS Ime,
       CASE WHEN EXISTS (SELECT 1 FROM DozvOrgArt d WHERE d.Sif_GrOrg = o.Sif_GrOrg AND d.Sifra_Gr = g.Sifra_Gr) THEN 'D' ELSE 'N' END AS Dozv
FROM GrOrg o CROSS JOIN Grupi g
WHERE o.Sif_GrOrg = @Sif_GrOrg AND @Tip_DozvOrgArt = 'GR'
UNION ALL
SELECT o.Sif_GrOrg, '', p.Sifra_Podg, '', '', '', '', p.Ime_Podg,
       CASE WHEN EXISTS (SELECT 1 FROM DozvOrgArt d WHERE d.Sif_GrOrg = o.Sif_GrOrg AND d.Sifra_Podg = p.Sifra_Podg) THEN 'D' ELSE 'N' END
FROM GrOrg o CROSS JOIN Podgrupi p
WHERE o.Sif_GrOrg = @Sif_GrOrg AND @Tip_DozvOrgArt = 'PODG'
UNION ALL
SELECT d.Sif_GrOrg, '', '', IFNULL(d.Tuga_Sini, ''), IFNULL(d.Sifra_Od, ''), IFNULL(d.Sifra_Do, ''), IFNULL(b.imeart, ''), IFNULL(a.imeart, ''), 'D'
FROM DozvOrgArt d LEFT JOIN KatArt a ON a.Sifra_Art = d.Sifra_Od LEFT JOIN KatArt b ON b.Sifra_Art = d.Sifra_Do
WHERE d.Sif_GrOrg = @Sif_GrOrg AND @Tip_DozvOrgArt NOT IN ('GR', 'PODG')
ORDER BY 2, 3, 4, 5;
