-- Stand-in for SQL Server: procedure SP_SM_Idni_Cenovnici, the article's active sales price lists
-- still valid on or after @OdDatum, for the choice window frmSelektCena (a-sm-cenartprod,
-- BazaTenokSMCenArtProd.PodigniIdniCenovnici); @TipRedAkc 'S' means both kinds.
SELECT SmCenArtProdID, Vazi_Od, Vazi_Do, CenaProd, TipRedAkc, SmCenArtProdAktiven, SmCenArtProdGrupenID, OpisCenArtProd
FROM SmCenArtProd WHERE Sifra_Art = @Sifra_Art AND SmCenArtProdAktiven = 'D' AND date(Vazi_Do) >= date(@OdDatum)
  AND (@TipRedAkc = 'S' OR TipRedAkc = @TipRedAkc)
ORDER BY Vazi_Od, SmCenArtProdID;
