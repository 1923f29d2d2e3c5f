-- Stand-in for SQL Server: procedure sp_PodigniCenPoPodgr_Kup @TipKup [, @PodelArt, @VratiSitePodel]
-- (BazaCenPodgrKat, a-cenkompodgr): one client's discounts (its code as TipKup), kind A a category
-- (Drugo1, Drugo2 as @PodelArt names, else Drugo7), B a subgroup, C a group, with the name of each.
SELECT p.Tip_Podelba, p.Sifra_Podelba, p.Uces, IFNULL(p.Uces2, 0) AS Uces2, IFNULL(p.Uces3, 0) AS Uces3,
       IFNULL(p.ParamN1, 0) AS ParamN1, IFNULL(p.ParamN2, 0) AS ParamN2, IFNULL(p.ParamN3, 0) AS ParamN3,
       CASE WHEN p.Tip_Podelba = 'A' THEN (SELECT Ime FROM (SELECT '1' AS k, Sifra, Ime FROM lkp_Drugo1 UNION ALL SELECT '2', Sifra, Ime FROM lkp_Drugo2
            UNION ALL SELECT '7', Sifra, Ime FROM lkp_Drugo7) d WHERE d.k = CASE WHEN rtrim(IFNULL(@PodelArt, '')) IN ('1', '2') THEN rtrim(@PodelArt) ELSE '7' END
            AND CAST(d.Sifra AS TEXT) = p.Sifra_Podelba) END AS Ime_7,
       CASE WHEN p.Tip_Podelba = 'B' THEN (SELECT Ime_Podg FROM Podgrupi WHERE Sifra_Podg = p.Sifra_Podelba) END AS Ime_Podg,
       CASE WHEN p.Tip_Podelba = 'C' THEN (SELECT Ime_Gr FROM Grupi WHERE Sifra_Gr = p.Sifra_Podelba) END AS Ime_Gr
FROM CenPoPodgr p WHERE p.TipKup = @TipKup AND p.Tip_Podelba IN ('A', 'B', 'C')
ORDER BY p.Tip_Podelba, p.Sifra_Podelba;
