-- Stand-in for SQL Server: procedure sp_ZacuvajCenPoPodgr, one client type's discount of a subgroup
-- or brand.
INSERT OR REPLACE INTO CenPoPodgr (Sifra_Podelba, TipKup, Tip_Podelba, Cena, Uces, Uces2)
VALUES (@Sifra_podelba, @TipKup, @Tip_Podelba, @Cena, @Uces, @Uces2);
