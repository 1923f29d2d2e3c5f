-- Stand-in for SQL Server: procedure sp_Pregled_GrOrg (IzvMatic.PregGrOrgEd, a-pr_gr_orged): the
-- stored groups of org units, each with the units it holds (SGrOrg), by group and unit.
SELECT g.Sif_GrOrg, g.Ime_GrOrg, s.Sifra_OE, o.ImeOrg
FROM GrOrg g LEFT JOIN SGrOrg s ON s.Sif_GrOrg = g.Sif_GrOrg LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE
ORDER BY g.Sif_GrOrg, s.Sifra_OE;
