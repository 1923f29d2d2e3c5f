-- Stand-in for SQL Server: procedure sp_SM_Brisi_SMCenArtPr_Org (a-sm-cenartprod, a chosen price
-- saved after its prices per unit group were typed: BazaTenokSMCenArtProd.BrisiSMCenArtPr_Org): the
-- unit groups' prices of price list @SMCenArtProdID of @Sifra_Art removed, to be written again.
DELETE FROM SmCenArtPr_Org WHERE SmCenArtProdID = @SMCenArtProdID AND Sifra_Art = @Sifra_Art;
