-- Stand-in for SQL Server: procedure sp_BrisiCenPoPodgr, all client-type discounts of a subgroup or
-- brand (a change deletes them and writes the grid again).
DELETE FROM CenPoPodgr WHERE Sifra_Podelba = @Sifra_podelba AND Tip_Podelba = @tip_podelba;
