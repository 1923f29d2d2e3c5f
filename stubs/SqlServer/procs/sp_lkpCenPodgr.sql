-- Stand-in for SQL Server: procedure sp_lkpCenPodgr, the discounts of a subgroup (or brand,
-- @Tip_podelba) for every client type (BazaCenPodgr.SmestiCeni), 0 where none is stored. The
-- client types are those of TipKomint (@TipTipKup 'T', the screen's default).
SELECT t.Sifra_Tip AS TipKup, t.ImeTip AS ImeTipKup, COALESCE(c.Uces, 0) AS Uces, COALESCE(c.Uces2, 0) AS Uces2
FROM TipKomint t LEFT JOIN CenPoPodgr c ON c.TipKup = t.Sifra_Tip AND c.Sifra_Podelba = @Sifra_podelba AND c.Tip_Podelba = @Tip_podelba
WHERE COALESCE(@TipTipKup, 'T') = 'T' AND (COALESCE(@SamoOdCenPoPodgr, 'N') <> 'D' OR c.TipKup IS NOT NULL)
ORDER BY t.Sifra_Tip;
