-- Stand-in for SQL Server: procedure sp_ZacuvajKasStav4 (BazaKasStav.ParamNov, a-kasa with Konfig
-- kasstavso4kluca D): a new cash or bank entry keyed also by its kind of cash desk (@TipBlag), as
-- sp_ZacuvajKasStav; answers its KStaID.
INSERT INTO KasStav (Sifra_Nal, P_I, Broj_Dok, TipBlag, Broj_Nal, Dod_Datum, Kto_Anal, Sifra_Kup, Dolzi, Pobaruva, Dev_Dolzi, Dev_Pobar, Kurs, KojaVal,
    Opis, Opis2, Lice, SMesto, USG, KasaGrupa, POsn, Sifra_OE, Sifra_Div, DokrId, Sifra_Nac, Danok1, Danok2, Kto_Osnovica)
VALUES (CAST(@Sifra_Nal AS INTEGER), @P_I, CAST(@Broj_Dok AS INTEGER), @TipBlag, @broj_Nal, @Dod_Datum, @Kto_Anal, @Sifra_Kup, @Dolzi, @Pobaruva, @Dev_Dolzi, @Dev_Pobar,
    @Kurs, @KojaVal, @Opis, @Opis2, @Lice, @SMesto, @USG, @KasaGrupa, @Posn, CAST(@sifra_oe AS INTEGER), @Sifra_Div, @DokrId, @Sifra_Nac,
    COALESCE(@Danok1, 0), COALESCE(@Danok2, 0), @Kto_Osnovica);
SELECT last_insert_rowid() AS KStaID;
