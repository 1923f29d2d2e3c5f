-- Stand-in for SQL Server: procedure SP_ZacuvajProveriGStav (BazaGStav.ZacuvajProveriGstav, the
-- automatic accounting's postings, SrvGlk.AzStavkaAvt): a new posting of the journal (@MoraGStav
-- D), or (N) the amounts added to the journal's posting with the same account, unit, currency,
-- description and division when there is one (a client's summary posting); answers its GStID.
UPDATE GStav SET Dolzi = Dolzi + COALESCE(@Dolzi, 0), Pobaruva = Pobaruva + COALESCE(@Pobaruva, 0),
    Dev_Dolzi = Dev_Dolzi + COALESCE(@Dev_Dolzi, 0), Dev_Pobaruva = Dev_Pobaruva + COALESCE(@Dev_Pobaruva, 0)
WHERE GStID = (SELECT MIN(GStID) FROM GStav WHERE @MoraGStav = 'N' AND Sifra_Nal = @Sifra_nal AND Broj_Nal = @Broj_nal
    AND Kto_Anal = @Kto_Anal AND IFNULL(Sifra_OE, 0) = IFNULL(CAST(@Sifra_OE AS INTEGER), 0) AND IFNULL(KojaVal, '') = IFNULL(@KojaVal, '')
    AND IFNULL(Opis, '') = IFNULL(@Opis, '') AND IFNULL(CAST(Sifra_Div AS TEXT), '') = IFNULL(CAST(@Sifra_Div AS TEXT), '') AND OdKade = 'A');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, Dev_Dolzi, Dev_Pobaruva, KojaVal,
    Str_Kto, OdKade, Sts_Kniz, KolkuVrski, RbrNalog, Opis, Opis2, Sifra_Div)
SELECT @Sifra_nal, @Broj_nal, @Datum_nal, @Datum_Dok, CAST(@Sifra_OE AS INTEGER), @Kto_Anal, COALESCE(@Dolzi, 0), COALESCE(@Pobaruva, 0),
    COALESCE(@Dev_Dolzi, 0), COALESCE(@Dev_Pobaruva, 0), @KojaVal, @Str_Kto, 'A', 'N', 0, @RbrNalog, @Opis, @Opis2, @Sifra_Div
WHERE changes() = 0;
SELECT CASE WHEN @MoraGStav = 'N' THEN (SELECT MIN(GStID) FROM GStav WHERE Sifra_Nal = @Sifra_nal AND Broj_Nal = @Broj_nal
    AND Kto_Anal = @Kto_Anal AND IFNULL(Sifra_OE, 0) = IFNULL(CAST(@Sifra_OE AS INTEGER), 0) AND IFNULL(KojaVal, '') = IFNULL(@KojaVal, '')
    AND IFNULL(Opis, '') = IFNULL(@Opis, '') AND IFNULL(CAST(Sifra_Div AS TEXT), '') = IFNULL(CAST(@Sifra_Div AS TEXT), '') AND OdKade = 'A') ELSE last_insert_rowid() END AS GStID;
