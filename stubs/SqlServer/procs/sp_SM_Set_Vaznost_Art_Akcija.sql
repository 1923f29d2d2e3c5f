-- Stand-in for SQL Server: procedure sp_SM_Set_Vaznost_Art_Akcija (a-sm-cenartprod, tab of the
-- promotions: a changed promotion's new validity, BazaTenokSmCenProdGrupen.SetVaznostArtAkcija):
-- every article price of the group list @SMCenArtProdGrupenID takes @Vazi_Od..@Vazi_Do.
UPDATE SmCenArtProd SET Vazi_Od = @Vazi_Od, Vazi_Do = @Vazi_Do WHERE SmCenArtProdGrupenID = @SMCenArtProdGrupenID;
