-- Stand-in for SQL Server: procedure sp_BrisiCenPoPodgr_Inv @TipKup, @tip_podelba (BazaCenPodgr with
-- Invertiran_TipKup D, a-cenpodgr_inv): all of one client type's subgroup (P) or brand (B)
-- discounts; a change deletes them and writes the grid again.
DELETE FROM CenPoPodgr WHERE TipKup = @TipKup AND Tip_Podelba = @tip_podelba;
