-- Stand-in for SQL Server: procedure sp_lkpCenGrOrg @Sifra_Art, @OznakaGrOrg (BazaCenGrOrg.SmestiCeni):
-- every active group of organizational units (with Konfig CenGrOrgPoOznaka D only those of the mark
-- typed, @OznakaGrOrg) with the article's price there (CenGrOrg; 0 and allowed when it has none) and
-- the article's stock in the group's units (SGrOrg, Stavr).
SELECT g.Sif_GrOrg, g.Ime_GrOrg, COALESCE(c.Cena, 0) AS Cena, COALESCE(c.Dozv, 'D') AS Dozv, COALESCE(c.Ispraten, '') AS Ispraten,
    COALESCE(c.CenaR, 0) AS CenaR,
    COALESCE((SELECT SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) FROM Stavr s JOIN SGrOrg o ON o.Sifra_OE = s.Sifra_OE
        WHERE o.Sif_GrOrg = g.Sif_GrOrg AND s.Sifra_Art = rtrim(@Sifra_Art)), 0) AS Zaliha, '' AS Zaokr_ZC, 'D' AS DanCeni
FROM GrOrg g LEFT JOIN CenGrOrg c ON c.Sif_GrOrg = g.Sif_GrOrg AND c.Sifra_Art = rtrim(@Sifra_Art)
WHERE COALESCE(g.Aktivna, 'D') = 'D' AND (@OznakaGrOrg IS NULL OR g.Oznaka = @OznakaGrOrg)
ORDER BY g.Sif_GrOrg;
