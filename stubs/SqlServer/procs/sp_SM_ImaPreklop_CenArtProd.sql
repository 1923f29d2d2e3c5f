-- Stand-in for SQL Server: procedure sp_SM_ImaPreklop_CenArtProd, another active sales price list
-- of the article of the same kind overlapping @Vazi_Od..@Vazi_Do (a-sm-cenartprod,
-- BazaTenokSMCenArtProd.ImaPreklopuvanje): its id and how many there are.
SELECT COALESCE(MAX(SmCenArtProdID), 0) AS SMCenArtProdID_Preklop, COUNT(*) AS Kolku_Preklop
FROM SmCenArtProd WHERE Sifra_Art = @Sifra_Art AND SmCenArtProdID <> @SmCenArtProdId AND TipRedAkc = @TipRedAkc AND SmCenArtProdAktiven = 'D'
  AND @Aktiven = 'D' AND date(Vazi_Od) <= date(@Vazi_Do) AND date(Vazi_Do) >= date(@Vazi_Od);
