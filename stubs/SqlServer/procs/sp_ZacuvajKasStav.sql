-- Stand-in for SQL Server: procedure sp_ZacuvajKasStav (BazaKasStav.ParamNov): a new cash or bank
-- entry; answers its KStaID. @MaxObidi (how many ids the server may try) needs no limit here: the
-- row takes the next id at once.
INSERT INTO KasStav (Sifra_Nal, P_I, Broj_Dok, Broj_Nal, Dod_Datum, Kto_Anal, Sifra_Kup, Dolzi, Pobaruva, Dev_Dolzi, Dev_Pobar, Kurs, KojaVal,
    Opis, Opis2, Lice, SMesto, USG, KasaGrupa, POsn, Sifra_OE, Sifra_Div, DokrId, Sifra_Nac, Danok1, Danok2, Kto_Osnovica)
VALUES (CAST(@Sifra_Nal AS INTEGER), @P_I, CAST(@Broj_Dok AS INTEGER), @broj_Nal, @Dod_Datum, @Kto_Anal, @Sifra_Kup, @Dolzi, @Pobaruva, @Dev_Dolzi, @Dev_Pobar,
    @Kurs, @KojaVal, @Opis, @Opis2, @Lice, @SMesto, @USG, @KasaGrupa, @Posn, CAST(@sifra_oe AS INTEGER), @Sifra_Div, @DokrId, @Sifra_Nac,
    COALESCE(@Danok1, 0), COALESCE(@Danok2, 0), @Kto_Osnovica);
SELECT last_insert_rowid() AS KStaID;
