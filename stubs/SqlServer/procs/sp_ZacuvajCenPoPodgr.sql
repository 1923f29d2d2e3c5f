-- Stand-in for SQL Server: procedure sp_ZacuvajCenPoPodgr, one client type's discount of a subgroup
-- or brand.
-- @Uces3, @ParamN1, @ParamN2, @ParamN3: a-cenkompodgr (the screen reached) always sends 0, the default.
INSERT OR REPLACE INTO CenPoPodgr (Sifra_Podelba, TipKup, Tip_Podelba, Cena, Uces, Uces2)
VALUES (@Sifra_podelba, @TipKup, @Tip_Podelba, @Cena, @Uces, @Uces2);
