-- Stand-in for SQL Server: procedure sp_PodigniCenGrOrgSoDozv (a-cengrorg1, BazaCenGrOrg1): the
-- prices of the articles in group of units @Sif_GrOrg (CenGrOrg) with their names and whether they
-- are allowed there (Dozv). With @Tip_DozvOrgArt (Konfig tip_dozvorgart) only the articles the
-- group's allowances of that kind (DozvOrgArt, a-dozvorgart) let it work with: by the article's group
-- (GR), subgroup (PODG), division Drugo1..5 (DR1..DR5) or code range (SIF); without it every price
-- with its stored Dozv.
SELECT c.Sif_GrOrg, c.Sifra_Art, a.ImeArt, c.Cena, CASE WHEN IFNULL(@Tip_DozvOrgArt, '') = '' THEN c.Dozv ELSE 'D' END AS Dozv,
       c.Ispraten, c.CenaR
FROM CenGrOrg c LEFT JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE c.Sif_GrOrg = @Sif_GrOrg
  AND (IFNULL(@Tip_DozvOrgArt, '') = '' OR EXISTS (SELECT 1 FROM DozvOrgArt d WHERE d.Sif_GrOrg = c.Sif_GrOrg AND (
         (@Tip_DozvOrgArt = 'GR' AND d.Sifra_Gr = p.Sifra_Gr)
      OR (@Tip_DozvOrgArt = 'PODG' AND d.Sifra_Podg = a.Sifra_Podg)
      OR (@Tip_DozvOrgArt = 'SIF' AND c.Sifra_Art BETWEEN d.Sifra_Od AND d.Sifra_Do)
      OR (@Tip_DozvOrgArt LIKE 'DR_' AND CAST(d.Tuga_Sini AS INT) = CAST(CASE substr(@Tip_DozvOrgArt, 3, 1)
              WHEN '1' THEN a.Drugo1 WHEN '2' THEN a.Drugo2 WHEN '3' THEN a.Drugo3 WHEN '4' THEN a.Drugo4 WHEN '5' THEN a.Drugo5 END AS INT)))))
ORDER BY c.Sifra_Art;
