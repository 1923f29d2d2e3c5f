-- Stand-in for SQL Server: procedure sp_SM_Brisi_SMCenArtProd (a-sm-cenartprod, a promotion's
-- article whose price was cleared or article changed: BazaTenokSMCenArtProd.BrisiCenGlava): the
-- price list @SMCenArtProdID of @Sifra_Art removed with its prices per unit group.
DELETE FROM SmCenArtPr_Org WHERE SmCenArtProdID = @SMCenArtProdID AND Sifra_Art = @Sifra_Art;
DELETE FROM SmCenArtProd WHERE SmCenArtProdID = @SMCenArtProdID AND Sifra_Art = @Sifra_Art;
