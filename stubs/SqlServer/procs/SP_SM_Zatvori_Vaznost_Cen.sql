-- Stand-in for SQL Server: procedure SP_SM_Zatvori_Vaznost_Cen, an overlapped sales price list of
-- the article closed on @StaviDatum (a-sm-cenartprod, BazaTenokSMCenArtProd.ZatvoriCenDoDatum).
UPDATE SmCenArtProd SET Vazi_Do = @StaviDatum WHERE SmCenArtProdID = @SMCenArtProdID AND Sifra_Art = @Sifra_Art;
