-- Stand-in for SQL Server: procedure SP_SM_Podigni_SMCenArtProd, every sales price list of an
-- article (a-sm-cenartprod's history tab, BazaTenokSMCenArtProd.PodigniCenGlava).
SELECT * FROM SmCenArtProd WHERE Sifra_Art = @Sifra_Art ORDER BY Vazi_Od, SmCenArtProdID;
