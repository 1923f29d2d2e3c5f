-- Stand-in for SQL Server: procedure SP_IzmeniDevKalk (BazaDevKalk.ParamIzm, a-devkalk): a stored
-- foreign-currency calculation's header changed in DevKalk; its items are stored anew after it.
UPDATE DevKalk SET Storno = @Storno, Datum_dok = @Datum_dok, ECD = @ECD, Opis = @Opis, KojaVal = @KojaVal, Kurs = @Kurs,
    Sifra_nal = @Sifra_nal, Broj_nal = @Broj_nal, Broj_dok = @Broj_Dok, TrosVoMatFak = @TrosVoMatFak, NeFaktTros = @NeFaktTros,
    NeFaktDanok1 = @NeFaktDanok1, NeFaktDanok2 = @NeFaktDanok2, Danok1Opc = @Danok1Opc, Danok2Opc = @Danok2Opc,
    Prelevman = @Prelevman, Prevoz = @Prevoz, Osiguruv = @Osiguruv, Spedicija = @Spedicija, BProvizija = @BProvizija,
    Carina = @Carina, Drugo = @Drugo, PrevozPoTez = @PrevozPoTez, Kalo = @Kalo, Kasa = @Kasa, Akciza = @Akciza
WHERE Sifra_oe = @Sifra_oe AND Sifra_Dok = @Sifra_Dok AND Broj_kalk = @Broj_Kalk;
