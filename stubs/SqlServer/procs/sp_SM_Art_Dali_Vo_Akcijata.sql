-- Stand-in for SQL Server: procedure sp_SM_Art_Dali_Vo_Akcijata (a-sm-cenartprod, a new promotional
-- price of an article: BazaTenokSMCenArtProd.Art_Dali_Veke_Vo_Akcijata): @VoAkcE 'D' when article
-- @Sifra_Art already has a price in the group list @SmCenArtProdGrupenId, else 'N'.
SELECT CASE WHEN EXISTS (SELECT 1 FROM SmCenArtProd WHERE Sifra_Art = @Sifra_Art
    AND SmCenArtProdGrupenID = @SmCenArtProdGrupenId) THEN 'D' ELSE 'N' END AS VoAkcE;
