-- Stand-in for SQL Server: procedure SP_ZacuvajGStav (BazaGStav.ParamNov, ZacuvajSamoGstav): a
-- new posting of the journal; answers its GStID.
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, FDrugo1, FDrugo2, FDrugo3, FDrugo4, FDrugo5, FGrOrg,
    FDr1_Kluc, FDr2_Kluc, FDr3_Kluc, FDr4_Kluc, FDr5_Kluc, FGr_Kluc, Kto_Anal, Dolzi, Pobaruva, Dev_Dolzi, Dev_Pobaruva, Kurs, KojaVal,
    Str_Kto, Bazna_Dolzi, Bazna_Pobaruva, OdKade, Sts_Kniz, KolkuVrski, RbrNalog, Opis, Opis2, Sifra_Div)
VALUES (@Sifra_nal, @Broj_nal, @Datum_nal, @Datum_Dok, CAST(@Sifra_OE AS INTEGER), @FDrugo1, @FDrugo2, @FDrugo3, @FDrugo4, @FDrugo5, @FGrOrg,
    @FDr1_Kluc, @FDr2_Kluc, @FDr3_Kluc, @FDr4_Kluc, @FDr5_Kluc, @FGr_Kluc, @Kto_Anal, @Dolzi, @Pobaruva, @Dev_Dolzi, @Dev_Pobaruva, COALESCE(@Kurs, 0), @KojaVal,
    @Str_Kto, COALESCE(@Bazna_Dolzi, 0), COALESCE(@Bazna_Pobaruva, 0), @OdKade, COALESCE(@Sts_Kniz, 'N'), COALESCE(@KolkuVrski, 0), @RbrNalog, @Opis, @Opis2, @Sifra_Div);
SELECT last_insert_rowid() AS GStID;
