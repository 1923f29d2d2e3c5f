-- Stand-in for SQL Server: procedure SP_SM_Idni_ProdGrupenCenovnici (a-sm-cenartprod, the promotions'
-- choice window frmSelektCena: BazaTenokSmCenProdGrupen.PodigniIdniCenProdGrupen): the active group
-- price lists of kind @TipRedAkc ('S' both) still valid on or after @OdDatum, in the window's
-- columns (the list's id as SmCenArtProdID, which the window gives back; its name as OpisCenArtProd).
SELECT SmCenArtProdGrupenID AS SmCenArtProdID, Vazi_Od, Vazi_Do, NULL AS CenaProd, TipRedAkc, SmCenArtProdAktiven,
    SmCenArtProdGrupenID, SmCenProdAkc_Ime AS OpisCenArtProd
FROM SMCenProdGrupen WHERE SmCenArtProdAktiven = 'D' AND date(Vazi_Do) >= date(@OdDatum)
  AND (@TipRedAkc = 'S' OR TipRedAkc = @TipRedAkc)
ORDER BY Vazi_Od, SmCenArtProdGrupenID;
