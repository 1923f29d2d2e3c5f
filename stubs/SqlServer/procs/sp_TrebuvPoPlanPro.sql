-- Stand-in for SQL Server: procedure sp_TrebuvPoPlanPro (a-pec_treb_GR): the requisition of
-- materials of a production plan (plant @Sif_GrOrg, plan type @Sifra_Nar, number @Broj_Plan): the
-- finished articles it makes (PlanProSta 'G') times their recipe (SostavKontr, for Za_Kolku), summed
-- per material, valued at the purchase price (@KojaCena 'N'/'P' the catalogue's Nabavna, 'S' its
-- planned price SpeCena; NULL: no value), with the tax of the material's tariff when @SoDDV is 'D'.
-- @Datum_Od/@Datum_Do come empty from both callers (a-pec_treb_GR, MaskPlanPro); @DatumCena and
-- @Sifra_OeCena (the price's date and unit) have nothing to pick here: the catalogue's prices keep
-- no date or unit.
SELECT s.Sifra_Sur AS Sifra_Art, k.ImeArt, k.EdMera, ROUND(SUM(p.Kolic * s.Ima_Kolic / COALESCE(NULLIF(s.Za_Kolku, 0), 1)), 4) AS Kolic,
    CASE WHEN @KojaCena IS NULL THEN NULL WHEN @KojaCena = 'S' THEN k.SpeCena ELSE k.Nabavna END
        * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0 ELSE 1 END AS Cena,
    CASE WHEN @KojaCena IS NULL THEN NULL
        ELSE ROUND(SUM(p.Kolic * s.Ima_Kolic / COALESCE(NULLIF(s.Za_Kolku, 0), 1)) * CASE WHEN @KojaCena = 'S' THEN k.SpeCena ELSE k.Nabavna END
                   * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0 ELSE 1 END, 2) END AS Iznos
FROM PlanProSta p JOIN SostavKontr s ON s.Sifra_Art = p.Sifra_Art AND s.KontrSer = p.KontrSer LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Sur
LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
WHERE p.GotovSur = 'G' AND p.Sif_GrOrg = @Sif_GrOrg AND p.Sifra_nar = @Sifra_Nar AND p.Broj_Plan = @Broj_Plan
GROUP BY s.Sifra_Sur ORDER BY s.Sifra_Sur;
