-- Stand-in for SQL Server: procedure sp_PromCena_SemaNaMarza (ObrPromCenaSemaMarza,
-- a-grppromcenasemamarza): new prices from the purchase price and the margin scheme. For each article
-- of the filters (subgroup, group, supplier account, range), its margin group (the article's, else its
-- subgroup's, else the scheme typed, @Grupa_Marza) gives the margin in the unit group @Sif_GrOrg
-- (GrpMarza); the new price is the catalogue's purchase price plus that margin. A change from the
-- group's price (CenGrOrg, else the catalogue's) within @MaxNamalProc .. @MaxZgolProc percent is
-- stored in CenGrOrg; the others are written to RazlCeniProbl, and @PocDatVreProbl gives their time
-- (NULL when there are none).
CREATE TEMP TABLE IF NOT EXISTS PromSema (Sifra_Art TEXT, StaraCena REAL, NabCena REAL, Proc_Marza REAL, NovaCena REAL, Proc_Prom REAL);
DELETE FROM PromSema;
INSERT INTO PromSema
SELECT x.Sifra_Art, x.StaraCena, x.NabCena, x.Proc_Marza, x.NovaCena,
       ROUND(CASE WHEN x.StaraCena <> 0 THEN (x.NovaCena - x.StaraCena) * 100.0 / x.StaraCena ELSE 0 END, 2)
FROM (SELECT a.Sifra_Art, COALESCE(c.Cena, a.Cena, 0) AS StaraCena, IFNULL(a.Nabavna, 0) AS NabCena, m.Proc_Marza,
             ROUND(IFNULL(a.Nabavna, 0) * (1 + m.Proc_Marza / 100.0), 2) AS NovaCena
      FROM KatArt a LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
      JOIN GrpMarza m ON m.Sif_GrOrg = @Sif_GrOrg
       AND m.Grupa_Marza = COALESCE(NULLIF(a.Grupa_Marza, 0), NULLIF(p.Grupa_Marza, 0), CAST(@Grupa_Marza AS INTEGER))
      LEFT JOIN CenGrOrg c ON c.Sifra_Art = a.Sifra_Art AND c.Sif_GrOrg = @Sif_GrOrg
      WHERE (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
        AND (@Kto IS NULL OR a.Kto = @Kto)
        AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)) x;
INSERT OR REPLACE INTO CenGrOrg (Sifra_Art, Sif_GrOrg, Cena, Dozv, CenaR, Ispraten)
SELECT s.Sifra_Art, @Sif_GrOrg, s.NovaCena, 'D', 0, '' FROM PromSema s
WHERE s.Proc_Prom BETWEEN CAST(@MaxNamalProc AS REAL) AND CAST(@MaxZgolProc AS REAL);
INSERT INTO RazlCeniProbl (Datum_Probl, Sif_GrOrg, Sifra_Art, StaraCena, NabCena, Proc_Marza, NovaCena, Proc_Prom)
SELECT datetime('now', 'localtime', 'start of day'), @Sif_GrOrg, s.Sifra_Art, s.StaraCena, s.NabCena, s.Proc_Marza, s.NovaCena, s.Proc_Prom
FROM PromSema s WHERE s.Proc_Prom NOT BETWEEN CAST(@MaxNamalProc AS REAL) AND CAST(@MaxZgolProc AS REAL);
SELECT CASE WHEN EXISTS (SELECT 1 FROM PromSema WHERE Proc_Prom NOT BETWEEN CAST(@MaxNamalProc AS REAL) AND CAST(@MaxZgolProc AS REAL))
       THEN datetime('now', 'localtime', 'start of day') END AS PocDatVreProbl;
