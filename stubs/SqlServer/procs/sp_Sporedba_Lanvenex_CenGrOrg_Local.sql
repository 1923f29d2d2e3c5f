-- Stand-in for SQL Server: procedure sp_Sporedba_Lanvenex_CenGrOrg_Local, the comparison of a
-- unit's own prices with the fixed prices (a-sporedba, IzvFin.SporedbaTekCenaCenCena): per article
-- of unit @Sifra_OE (every unit's when NULL) its price in Lanvenex and its stock from the stored
-- items (Stavr), against the fixed price of each group of units the unit belongs to (SGrOrg,
-- CenGrOrg). @SamoSoZal 'D' keeps the articles in stock, @SamoRazliki 'D' those whose prices differ.
SELECT * FROM (
  SELECT CAST(l.Sifra_OE AS INT) AS Sifra_OE, l.Sifra_Art, a.ImeArt, a.EdMera, g.Sif_GrOrg,
         COALESCE((SELECT SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) FROM Stavr s
                   WHERE s.Sifra_OE = CAST(l.Sifra_OE AS INT) AND s.Sifra_Art = l.Sifra_Art), 0) AS Zaliha,
         l.Cena, c.Cena AS CenaFix, l.Cena - c.Cena AS Razlika
  FROM Lanvenex l
  JOIN SGrOrg g ON g.Sifra_OE = CAST(l.Sifra_OE AS INT)
  JOIN CenGrOrg c ON c.Sif_GrOrg = g.Sif_GrOrg AND c.Sifra_Art = l.Sifra_Art
  LEFT JOIN KatArt a ON a.Sifra_Art = l.Sifra_Art
  WHERE @Sifra_OE IS NULL OR CAST(l.Sifra_OE AS INT) = @Sifra_OE
) x
WHERE (COALESCE(@SamoSoZal, 'N') <> 'D' OR Zaliha <> 0) AND (COALESCE(@SamoRazliki, 'N') <> 'D' OR Razlika <> 0)
ORDER BY Sifra_OE, Sifra_Art, Sif_GrOrg;
