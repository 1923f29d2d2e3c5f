-- Stand-in for SQL Server: procedure SP_SM_Podigni_SMCenArtProd_1, one sales price list of an
-- article by its id (a-sm-cenartprod, BazaTenokSMCenArtProd.PodigniCenGlava_1).
SELECT * FROM SmCenArtProd WHERE Sifra_Art = @Sifra_Art AND SmCenArtProdID = @SmCenArtProdId;
