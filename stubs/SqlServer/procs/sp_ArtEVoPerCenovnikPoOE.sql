-- Stand-in for SQL Server: procedure sp_ArtEVoPerCenovnikPoOE @Sifra_Art (MaskCenGrOrg, a-CenGrOrg with
-- Konfig Ne902AkoPerCen D or P): the units where a periodic price list of a retail type (TipCen
-- empty or 1) holds the article today (PerCenCeni: the row's own unit, else the units its type holds
-- for, TipPerCenVaziZa, by unit or by group of units); those get no price change (902) from here.
SELECT DISTINCT u.Sifra_OE
FROM PerCenCeni p JOIN TipPerCenovnik t ON t.Sifra_TipC = p.Sifra_TipC
JOIN (SELECT p2.rowid AS Red, p2.Sifra_OE FROM PerCenCeni p2 WHERE p2.Sifra_OE IS NOT NULL
      UNION SELECT p3.rowid, COALESCE(v.Sifra_OE, s.Sifra_OE) FROM PerCenCeni p3
      JOIN TipPerCenVaziZa v ON v.Sifra_TipC = p3.Sifra_TipC LEFT JOIN SGrOrg s ON s.Sif_GrOrg = v.Sif_GrOrg
      WHERE p3.Sifra_OE IS NULL) u ON u.Red = p.rowid
WHERE p.Sifra_Art = rtrim(@Sifra_Art) AND COALESCE(t.TipCen, '') IN ('', '1')
  AND date(p.Datum_Od) <= date('now') AND date(p.Datum_Do) >= date('now') AND u.Sifra_OE IS NOT NULL
ORDER BY u.Sifra_OE;
