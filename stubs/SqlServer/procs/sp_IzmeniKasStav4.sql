-- Stand-in for SQL Server: procedure sp_IzmeniKasStav4 (BazaKasStav.ParamIzm, a-kasa with Konfig
-- kasstavso4kluca D): the cash or bank entry of the key and kind of cash desk (@TipBlag) takes the
-- values sent, as SP_IzmeniKasStav.
UPDATE KasStav SET Broj_Nal = @broj_Nal, Dod_Datum = @Dod_Datum, Kto_Anal = @Kto_Anal, Sifra_Kup = @Sifra_Kup, Dolzi = @Dolzi, Pobaruva = @Pobaruva,
    Dev_Dolzi = @Dev_Dolzi, Dev_Pobar = @Dev_Pobar, Kurs = @Kurs, KojaVal = @KojaVal, Opis = @Opis, Opis2 = @Opis2, Lice = @Lice, SMesto = @SMesto,
    USG = @USG, KasaGrupa = @KasaGrupa, POsn = @Posn, Sifra_OE = CAST(@sifra_oe AS INTEGER), Sifra_Div = @Sifra_Div, DokrId = @DokrId,
    Sifra_Nac = @Sifra_Nac, Danok1 = COALESCE(@Danok1, 0), Danok2 = COALESCE(@Danok2, 0), Kto_Osnovica = @Kto_Osnovica,
    Datum_Izm = datetime('now', 'localtime')
WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND P_I = @P_I AND Broj_Dok = CAST(@Broj_Dok AS INTEGER)
  AND IFNULL(TipBlag, '') = IFNULL(@TipBlag, '');
