-- Stand-in for SQL Server: procedure sp_lkpCenPodgr_Inv @TipKup, @Tip_podelba (BazaCenPodgr with
-- Invertiran_TipKup D, a-cenpodgr_inv): one client type's discounts on every subgroup (P) or brand
-- (B), 0 where none is stored.
SELECT d.Sifra AS Sifra_Podelba, d.Ime AS ImePodelba, COALESCE(c.Uces, 0) AS Uces, COALESCE(c.Uces2, 0) AS Uces2
FROM (SELECT Sifra_Podg AS Sifra, Ime_Podg AS Ime FROM Podgrupi WHERE @Tip_podelba = 'P'
      UNION ALL SELECT CAST(Sifra AS TEXT), Ime FROM lkp_DrgPodel WHERE @Tip_podelba = 'B') d
LEFT JOIN CenPoPodgr c ON c.TipKup = @TipKup AND c.Tip_Podelba = @Tip_podelba AND c.Sifra_Podelba = d.Sifra
ORDER BY d.Sifra;
