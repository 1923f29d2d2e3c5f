-- Stand-in for SQL Server: procedure SP_DajRabatZaTipKup @tipkup, @sifra_art [, @TipPodelArt],
-- @uces OUTPUT, @uces2 OUTPUT, @uces3 OUTPUT (MaskDokrStavki.VidiRabatPoPodgr, a-matdok with Konfig
-- rabat_od_podgr D: an invoice item's discount): the discounts of the client's type (or of the
-- client field Konfig CenPoPodgrTipKup names) for the article's subgroup (CenPoPodgr kind P,
-- a-cenpodgr), or with @TipPodelArt B for its brand (kind B, KatArt.sifra_drg); none gives 0.
SELECT IFNULL(MAX(p.Uces), 0) AS uces, IFNULL(MAX(p.Uces2), 0) AS uces2, IFNULL(MAX(p.Uces3), 0) AS uces3
FROM CenPoPodgr p JOIN KatArt a ON a.Sifra_Art = rtrim(@sifra_art)
WHERE p.TipKup = rtrim(@tipkup)
  AND ((IFNULL(@TipPodelArt, '') <> 'B' AND p.Tip_Podelba = 'P' AND p.Sifra_Podelba = a.sifra_podg)
    OR (@TipPodelArt = 'B' AND p.Tip_Podelba = 'B' AND ltrim(p.Sifra_Podelba, '0') = ltrim(CAST(a.sifra_drg AS TEXT), '0')));
