-- Stand-in for SQL Server: procedure sp_SM_POdigniProd_GrupenID (a-sm-cenartprod, a promotion's
-- articles: BazaTenokSMCenArtProd.PodigniCenGrupenID): the articles' sales prices of the group price
-- list @SmCenArtProdGrupenID.
SELECT * FROM SmCenArtProd WHERE SmCenArtProdGrupenID = @SmCenArtProdGrupenID ORDER BY SmCenArtProdID;
