-- Stand-in for SQL Server: procedure SP_SM_Podigni_SMCenProdGrupen (a-sm-cenartprod, a promotion
-- picked in the choice window: BazaTenokSmCenProdGrupen.PodigniCenProdGrupenGlava): the group price
-- list @SmCenArtProdGrupenID.
SELECT SmCenArtProdGrupenID, SmCenProdAkc_Ime, Vazi_Od, Vazi_Do, TipRedAkc, SmCenArtProdAktiven
FROM SMCenProdGrupen WHERE SmCenArtProdGrupenID = @SmCenArtProdGrupenID;
