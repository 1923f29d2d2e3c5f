-- Stand-in for SQL Server: procedure sp_SM_CenArtProd_Ist_Li_E (a-sm-cenartprod, leaving a chosen
-- price: BazaTenokSMCenArtProd.IstaLiECenGlava): @IstLiE 'D' when the stored price list
-- @SMCenArtProdID of @Sifra_Art has the sent price, validity, kind and activity, else 'N'.
SELECT CASE WHEN EXISTS (SELECT 1 FROM SmCenArtProd WHERE SmCenArtProdID = @SMCenArtProdID AND Sifra_Art = @Sifra_Art
    AND CenaProd = @CenaProd AND date(Vazi_Od) = date(@Vazi_Od) AND date(Vazi_Do) = date(@Vazi_Do)
    AND TipRedAkc = @TipRedAkc AND SmCenArtProdAktiven = @Aktiven) THEN 'D' ELSE 'N' END AS IstLiE;
