-- Stand-in for SQL Server: procedure sp_SM_ZacuvajSMCenProdGrupen (a-sm-cenartprod, tab of the
-- promotions, F8 on a new one: BazaTenokSmCenProdGrupen.ZacuvajCenProdGlava): a new group price list
-- (SMCenProdGrupen) from the typed name, validity, kind and activity; its new id in @SMCenArtProdGrupenID.
INSERT INTO SMCenProdGrupen (SmCenProdAkc_Ime, Vazi_Od, Vazi_Do, TipRedAkc, SmCenArtProdAktiven)
VALUES (@SMCenProdAkc_Ime, @Vazi_Od, @Vazi_Do, @TipRedAkc, @Aktiven);
SELECT last_insert_rowid() AS SMCenArtProdGrupenID;
