-- Stand-in for SQL Server: procedure sp_SM_IzmeniSMCenProdGrupen (a-sm-cenartprod, tab of the
-- promotions, F8 on a chosen one: BazaTenokSmCenProdGrupen.IzmeniCenGlava): the group price list
-- @SMCenArtProdGrupenID takes the typed name, validity, kind and activity.
UPDATE SMCenProdGrupen SET SmCenProdAkc_Ime = @SMCenProdAkc_Ime, Vazi_Od = @Vazi_Od, Vazi_Do = @Vazi_Do,
    TipRedAkc = @TipRedAkc, SmCenArtProdAktiven = @Aktiven
WHERE SmCenArtProdGrupenID = @SMCenArtProdGrupenID;
