-- Stand-in for SQL Server: procedure sp_BrisiCenPoPodgr_Kup @TipKup (BazaCenPodgrKat, a-cenkompodgr):
-- all of one client's discounts (its code as TipKup), before a save writes its grid again.
DELETE FROM CenPoPodgr WHERE TipKup = @TipKup AND Tip_Podelba IN ('A', 'B', 'C');
