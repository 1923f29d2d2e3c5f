-- Stand-in for SQL Server: procedure SP_IzmeniAkcijaPromo, a changed promotion (a-vnes_akciipromo,
-- BazaAkciiPromo.ParamIzm); its articles are deleted and written again.
UPDATE AkciiPromo SET Opis_Akcija = @Opis_Akcija, Aktivna = @Aktivna, Datum_Poc = @Datum_Poc, Datum_Kr = @Datum_Kr,
    Sif_GrPat = @Sif_GrPat, Sifra_Podelba = @Sifra_Podelba WHERE Ozn_Akcija = rtrim(@Ozn_Akcija);
