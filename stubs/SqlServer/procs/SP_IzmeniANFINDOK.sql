-- Stand-in for SQL Server: procedure SP_IzmeniANFINDOK (BazaFinDok.ParamIzm): a stored financial
-- document, by @ANID, takes the values sent.
UPDATE ANFINDOK SET Sifra_OE = CAST(@Sifra_oe AS INTEGER), Sifra_Dok = CAST(@Sifra_dok AS INTEGER), Broj_Dok = CAST(@Broj_Dok AS INTEGER),
    BrojDok = COALESCE(@BrojDok, ''), Sifra_Nal = CAST(@Sifra_nal AS INTEGER), Broj_Nal = @Broj_nal, Datum_Nal = @Datum_Nal, Kto = COALESCE(@Kto, ''),
    Kto_Kontra = @Kto_Kontra, Sifra_Za = COALESCE(@Sifra_Za, ''), Sifra_Kup = COALESCE(@Sifra_Kup, ''), Dolzi = @Dolzi, Pobaruva = @Pobaruva,
    Dev_Dolzi = @Dev_Dolzi, Dev_Pobaruva = @Dev_Pobaruva, Kurs = @Kurs, KojaVal = COALESCE(@KojaVal, ''), Sifra_Pat = @Sifra_pat,
    Datum_Dok = @Datum_Dok, Rok = @Rok, Sifra_OpIz = @Sifra_OpIz, Danok1 = @Danok1, Danok2 = @Danok2, DanokNeOdb = COALESCE(@DanokNeOdb, 0),
    Opis = COALESCE(@Opis, ''), Broj_Kalk = @Broj_Kalk, Sifra_DokDK = @Sifra_DokDK, Odnadvor = COALESCE(@Odnadvor, ''),
    TipDevKalk = COALESCE(@TipDevKalk, ''), Sifra_Nivo = @Sifra_Nivo, SlobText = COALESCE(@SlobText, ''), Sifra_Div = @Sifra_Div
WHERE AnID = @ANID;
