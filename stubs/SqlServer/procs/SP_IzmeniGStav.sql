-- Stand-in for SQL Server: procedure SP_IzmeniGStav (BazaGStav.ParamIzm): the posting @GStID
-- takes the values sent.
UPDATE GStav SET Sifra_Nal = @Sifra_nal, Broj_Nal = @Broj_nal, Datum_Nal = @Datum_nal, Datum_Dok = @Datum_Dok, Sifra_OE = CAST(@Sifra_OE AS INTEGER),
    FDrugo1 = @FDrugo1, FDrugo2 = @FDrugo2, FDrugo3 = @FDrugo3, FDrugo4 = @FDrugo4, FDrugo5 = @FDrugo5, FGrOrg = @FGrOrg,
    FDr1_Kluc = @FDr1_Kluc, FDr2_Kluc = @FDr2_Kluc, FDr3_Kluc = @FDr3_Kluc, FDr4_Kluc = @FDr4_Kluc, FDr5_Kluc = @FDr5_Kluc, FGr_Kluc = @FGr_Kluc,
    Kto_Anal = @Kto_Anal, Dolzi = @Dolzi, Pobaruva = @Pobaruva, Dev_Dolzi = @Dev_Dolzi, Dev_Pobaruva = @Dev_Pobaruva, Kurs = COALESCE(@Kurs, 0),
    KojaVal = @KojaVal, Str_Kto = @Str_Kto, Bazna_Dolzi = COALESCE(@Bazna_Dolzi, 0), Bazna_Pobaruva = COALESCE(@Bazna_Pobaruva, 0), OdKade = @OdKade,
    Sts_Kniz = COALESCE(@Sts_Kniz, Sts_Kniz), RbrNalog = @RbrNalog, Opis = @Opis, Opis2 = @Opis2, Sifra_Div = @Sifra_Div, Datum_Izm = CURRENT_TIMESTAMP
WHERE GStID = @GStID;
