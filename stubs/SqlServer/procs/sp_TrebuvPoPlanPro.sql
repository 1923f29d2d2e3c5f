-- Stand-in for SQL Server: procedure sp_TrebuvPoPlanPro (a-pec_treb_GR): the requisition of
-- materials of a production plan (plant @Sif_GrOrg, plan type @Sifra_Nar, number @Broj_Plan): the
-- finished articles it makes (PlanProSta 'G') times their recipe (SostavKontr, for Za_Kolku), summed
-- per material, valued as sp_PreglSostavGR values a recipe: @KojaCena 'N' the last purchase price
-- (the catalogue's Nabavna), 'P' the planned price (CeniPlanski: the latest from on or before
-- @DatumCena for a group of units unit @Sifra_OeCena belongs to), 'S' the average purchase price of
-- what came into unit @Sifra_OeCena up to @DatumCena; 0 where there is none; NULL: no value. With
-- @SoDDV 'D' the price holds the material's tax, else not (a planned price stored with tax, DanCena
-- 'D', loses it without); the price rounded to 4 decimals, the value to 2. @Datum_Od/@Datum_Do
-- come empty from both callers (a-pec_treb_GR, MaskPlanPro).
WITH c AS (
  SELECT k.Sifra_Art, CASE @KojaCena WHEN 'N' THEN k.Nabavna
    WHEN 'P' THEN COALESCE(pl.Cena, 0)
    WHEN 'S' THEN COALESCE((SELECT SUM(s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.DokCena, 0), s.Cena)) / NULLIF(SUM(s.Kolic), 0)
        FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.VlIzl = 'V' AND s.Sifra_OE = CAST(@Sifra_OeCena AS INTEGER)
          AND date(s.Datum_Dok) <= date(@DatumCena)), 0) END AS Cena,
    CASE WHEN @KojaCena = 'P' AND pl.DanCena = 'D' THEN 'D' ELSE 'N' END AS SoDanok
  FROM KatArt k LEFT JOIN CeniPlanski pl ON pl.rowid = (SELECT p.rowid FROM CeniPlanski p WHERE p.Sifra_Art = k.Sifra_Art
        AND date(p.Vazi_Od) <= date(@DatumCena)
        AND p.Sif_GrOrg IN (SELECT Sif_GrOrg FROM SGrOrg WHERE Sifra_OE = CAST(@Sifra_OeCena AS INTEGER)) ORDER BY p.Vazi_Od DESC LIMIT 1)),
d AS (
  SELECT c.Sifra_Art, ROUND(c.Cena * CASE WHEN @SoDDV = 'D' AND c.SoDanok = 'N' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0
                                          WHEN IFNULL(@SoDDV, 'N') <> 'D' AND c.SoDanok = 'D' THEN 1 / (1 + IFNULL(t.ProcOsn, 0) / 100.0)
                                          ELSE 1 END, 4) AS Cena
  FROM c JOIN KatArt k ON k.Sifra_Art = c.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar)
SELECT s.Sifra_Sur AS Sifra_Art, k.ImeArt, k.EdMera, ROUND(SUM(p.Kolic * s.Ima_Kolic / COALESCE(NULLIF(s.Za_Kolku, 0), 1)), 4) AS Kolic,
    d.Cena, ROUND(ROUND(SUM(p.Kolic * s.Ima_Kolic / COALESCE(NULLIF(s.Za_Kolku, 0), 1)), 4) * d.Cena, 2) AS Iznos
FROM PlanProSta p JOIN SostavKontr s ON s.Sifra_Art = p.Sifra_Art AND s.KontrSer = p.KontrSer LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Sur
LEFT JOIN d ON d.Sifra_Art = s.Sifra_Sur
WHERE p.GotovSur = 'G' AND p.Sif_GrOrg = @Sif_GrOrg AND p.Sifra_nar = @Sifra_Nar AND p.Broj_Plan = @Broj_Plan
GROUP BY s.Sifra_Sur ORDER BY s.Sifra_Sur;
