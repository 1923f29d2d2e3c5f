-- Stand-in for SQL Server: procedure sp_PodigniCenGrOrgSoDozv (a-cengrorg1, BazaCenGrOrg1): the
-- prices of the articles in group of units @Sif_GrOrg (CenGrOrg) with their names and whether they
-- are allowed there (Dozv); @Tip_DozvOrgArt (the kind of allowance kept per unit) is not kept here.
SELECT c.Sif_GrOrg, c.Sifra_Art, a.ImeArt, c.Cena, c.Dozv, c.Ispraten, c.CenaR
FROM CenGrOrg c LEFT JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art
WHERE c.Sif_GrOrg = @Sif_GrOrg ORDER BY c.Sifra_Art;
