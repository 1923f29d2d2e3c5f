-- Stand-in for SQL Server: procedure SP_SM_Zatvori_Vaznost_CenNab, an overlapped purchase price
-- list of the article closed on @StaviDatum (a-sm-cenartnab, BazaTenokSMCenArtNab.ZatvoriCenDoDatum).
UPDATE SMCenArtNab SET Vazi_Do = @StaviDatum WHERE SMCenArtNabID = @SMCenArtNabID AND Sifra_Art = @Sifra_Art;
