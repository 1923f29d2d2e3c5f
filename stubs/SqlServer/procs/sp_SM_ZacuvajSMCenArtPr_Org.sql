-- Stand-in for SQL Server: procedure sp_SM_ZacuvajSMCenArtPr_Org (a-sm-cenartprod, the prices per
-- unit group typed under "po org. ed.": BazaTenokSMCenArtProd.ZacuvajSMCenArtPr_Org): one unit
-- group's price of price list @SMCenArtProdId of @Sifra_Art.
INSERT INTO SmCenArtPr_Org (Sifra_Art, SmCenArtProdID, Sif_GrOrg, CenaProdOrg, AktivenOrg, OpisCenArtProdOrg)
VALUES (@Sifra_Art, @SMCenArtProdId, @Sif_GrOrg, @CenaProdOrg, @AktivenOrg, @OpisCenArtProdOrg);
