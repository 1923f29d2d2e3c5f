-- Stand-in for SQL Server: procedure SP_ZacuvajANFINDOK (BazaFinDok.ParamNov): a new financial
-- document. Answers its AnID (@NovAnid) and its number (@Broj_Dok): the one asked for, or the
-- next free one of the unit and type when that is taken. @MaxObidi (how many numbers the server may
-- try) needs no limit here: the next free number is taken at once. The paid amounts @Plateno_Dolzi,
-- @Plateno_Pobar, @Dev_Plat_Dolzi and @Dev_Plat_Pobar are not kept: the stand-in's ANFINDOK has no such
-- columns, what is paid follows from the closings.
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Kto_Kontra, Sifra_Za, Sifra_Kup,
    Dolzi, Pobaruva, Dev_Dolzi, Dev_Pobaruva, Kurs, KojaVal, Sifra_Pat, Datum_Dok, Rok, Sifra_Oper, Sifra_OpIz, Danok1, Danok2,
    DanokNeOdb, Opis, Broj_Kalk, Sifra_DokDK, Odnadvor, TipDevKalk, Sifra_Nivo, SlobText, Sifra_Div)
SELECT CAST(@Sifra_oe AS INTEGER), CAST(@Sifra_dok AS INTEGER),
    CASE WHEN EXISTS (SELECT 1 FROM ANFINDOK WHERE Sifra_OE = CAST(@Sifra_oe AS INTEGER) AND Sifra_Dok = CAST(@Sifra_dok AS INTEGER) AND Broj_Dok = CAST(@Broj_Dok AS INTEGER))
         THEN (SELECT MAX(Broj_Dok) + 1 FROM ANFINDOK WHERE Sifra_OE = CAST(@Sifra_oe AS INTEGER) AND Sifra_Dok = CAST(@Sifra_dok AS INTEGER))
         ELSE CAST(@Broj_Dok AS INTEGER) END,
    COALESCE(@BrojDok, ''), CAST(@Sifra_nal AS INTEGER), @Broj_nal, @Datum_Nal, COALESCE(@Kto, ''), @Kto_Kontra, COALESCE(@Sifra_Za, ''), COALESCE(@Sifra_Kup, ''),
    @Dolzi, @Pobaruva, @Dev_Dolzi, @Dev_Pobaruva, @Kurs, COALESCE(@KojaVal, ''), @Sifra_pat, @Datum_Dok, @Rok, @Sifra_oper, @Sifra_OpIz, @Danok1, @Danok2,
    COALESCE(@DanokNeOdb, 0), COALESCE(@Opis, ''), @Broj_Kalk, @Sifra_DokDK, COALESCE(@Odnadvor, ''), COALESCE(@TipDevKalk, ''), @Sifra_Nivo, COALESCE(@SlobText, ''), @Sifra_Div;
SELECT AnID AS NovAnid, Broj_Dok FROM ANFINDOK WHERE AnID = last_insert_rowid();
