-- Stand-in for SQL Server: procedure SP_IzmeniDevFra (BazaDevFra.ParamIzm, a-devfri): a stored
-- foreign-currency invoice's header changed in DevFra; its items are stored anew after it.
UPDATE DevFra SET Storno = @Storno, Identif_Br = @Ekst_Br, Datum_dok = @Datum_dok, ECD = @ECD, Opis = @Opis, KojaVal = @KojaVal,
    Kurs = @Kurs, Sifra_Kup = @Sifra_kup, Kto = @Kto, Sifra_nal = @Sifra_nal, Broj_nal = @Broj_nal, Broj_Dok = @Broj_Dok, Swift = @Swift,
    Ispratnica = @Ispratnica, Banka = @Banka, Vozilo = @Vozilo, KojaSmetka = @KojaSmetka, TekstPosle = @TekstPosle, Koleti = @Koleti,
    Bruto = @Bruto, Neto = @Neto, Rok_Dosp = @Rok_Dosp, DevIznos = @DevIznos, Paleti = @Paleti, TekstPred = @TekstPred,
    Usluzna = @Usluzna, DenLogo = @DenLogo, Paritet = @Paritet, Izn_Prevoz = @Izn_Prevoz, Sifra_Pat = @Sifra_Pat,
    Sifra_OeNar = @Sifra_OeNar, Sifra_Nar = @Sifra_Nar, Broj_Nar = @Broj_Nar, Sifra_Obj = @Sifra_Obj
WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_Dok AND Broj_DevF = @Broj_DevF;
