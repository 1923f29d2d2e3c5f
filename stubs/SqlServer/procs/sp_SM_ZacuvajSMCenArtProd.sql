-- Stand-in for SQL Server: procedure sp_SM_ZacuvajSMCenArtProd, a new sales price list of an
-- article (a-sm-cenartprod, BazaTenokSMCenArtProd.ZacuvajCenGlava): its new id in @SMCenArtProdID.
INSERT INTO SmCenArtProd (Sifra_Art, SmCenArtProd_Ime, CenaProd, Vazi_Od, Vazi_Do, TipRedAkc, SmCenArtProdAktiven, SmCenArtProdGrupenID, OpisCenArtProd, DatumNabC)
VALUES (@Sifra_Art, @SMCenArtProd_Ime, @CenaProd, @Vazi_Od, @Vazi_Do, @TipRedAkc, @Aktiven, @SMCenArtProdGrupenID, @OpisCenArtProd, @DatumNabC);
SELECT last_insert_rowid() AS SMCenArtProdID;
