-- Stand-in for SQL Server: procedure sp_PregledCenPoPodgr (a-cenpodgr, a-cenpodgr_inv, a-cenkompodgr: the
-- Pregled button of the discounts by subgroup, MaskOpst -> IzvMatic.PreglCenPoPodgr): the discounts and
-- prices by client type (or client) and subgroup (CenPoPodgr of kind @Tip_Podelba, P subgroups without
-- it; B brands, otherwise the article division Drugo1), of subgroup @Sifra_Podg and type @TipKup or
-- all, with the names of the type or client and of the subgroup, brand or division.
SELECT p.TipKup, COALESCE(t.ImeTip, k.ImeKup, '') AS ImeTip, p.Tip_Podelba, p.Sifra_Podelba,
       COALESCE(CASE COALESCE(@Tip_Podelba, 'P') WHEN 'P' THEN g.Ime_Podg WHEN 'B' THEN b.Ime ELSE d.Ime_1 END, '') AS ImePodelba,
       g.Sifra_Gr, p.Uces, IFNULL(p.Uces2, 0) AS Uces2, IFNULL(p.Cena, 0) AS Cena
FROM CenPoPodgr p
LEFT JOIN TipKomint t ON t.Sifra_Tip = p.TipKup
LEFT JOIN Komint k ON k.Sifra_Kup = p.TipKup
LEFT JOIN Podgrupi g ON g.Sifra_Podg = p.Sifra_Podelba
LEFT JOIN DrgPodel b ON CAST(b.Sifra_Drg AS TEXT) = ltrim(p.Sifra_Podelba, '0')
LEFT JOIN Drugo1 d ON CAST(d.Sifra_1 AS TEXT) = ltrim(p.Sifra_Podelba, '0')
WHERE p.Tip_Podelba = COALESCE(@Tip_Podelba, 'P')
  AND (@Sifra_Podg IS NULL OR p.Sifra_Podelba = @Sifra_Podg)
  AND (@TipKup IS NULL OR p.TipKup = @TipKup)
ORDER BY p.TipKup, p.Sifra_Podelba;
