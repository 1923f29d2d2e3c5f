-- Stand-in for SQL Server: procedure sp_SM_Obezb_Ista_Vaznost_Akcija (a-sm-cenartprod, a promotion's
-- save: BazaTenokSMCenArtProd.Obezbedi_Ista_Vaznost_Akcija): @VoRedE 'D' when every article price of
-- the group list @SmCenArtProdGrupenId is valid exactly @Vazi_Od..@Vazi_Do, 'N' when one is not.
SELECT CASE WHEN EXISTS (SELECT 1 FROM SmCenArtProd WHERE SmCenArtProdGrupenID = @SmCenArtProdGrupenId
    AND (date(Vazi_Od) <> date(@Vazi_Od) OR date(Vazi_Do) <> date(@Vazi_Do))) THEN 'N' ELSE 'D' END AS VoRedE;
