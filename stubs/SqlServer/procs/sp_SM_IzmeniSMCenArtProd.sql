-- Stand-in for SQL Server: procedure sp_SM_IzmeniSMCenArtProd, an article's sales price list
-- changed (a-sm-cenartprod, a chosen list saved again: BazaTenokSMCenArtProd.IzmeniCenGlava):
-- its name, price, validity, kind, activity, group list (left out for none), note and date.
UPDATE SmCenArtProd SET SmCenArtProd_Ime = @SMCenArtProd_Ime, CenaProd = @CenaProd, Vazi_Od = @Vazi_Od, Vazi_Do = @Vazi_Do,
    TipRedAkc = @TipRedAkc, SmCenArtProdAktiven = @Aktiven, SmCenArtProdGrupenID = @SMCenArtProdGrupenID,
    OpisCenArtProd = @OpisCenArtProd, DatumNabC = @DatumNabC
WHERE SmCenArtProdID = @SMCenArtProdID AND Sifra_Art = rtrim(@Sifra_Art);
