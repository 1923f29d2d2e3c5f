-- Stand-in for SQL Server: procedure SP_IzmeniDevNar (BazaDevNar.ParamIzm, a-devnar): a stored
-- foreign-currency order's header changed in DevNar; its items are stored anew after it.
UPDATE DevNar SET Storno = @Storno, Identif_Br = @Identif_Br, Datum_Nar = @Datum_Nar, ECD = @ECD, Opis = @Opis, KojaVal = @KojaVal,
    Kurs = @Kurs, Sifra_Kup = @Sifra_kup, Kto = @Kto, Sifra_nal = @Sifra_nal, Broj_nal = @Broj_nal, Broj_Nar = @Broj_Nar, Swift = @Swift,
    Ispratnica = @Ispratnica, Banka = @Banka, Vozilo = @Vozilo, KojaSmetka = @KojaSmetka, TekstPosle = @TekstPosle, Koleti = @Koleti,
    Bruto = @Bruto, Neto = @Neto, Rok_Dosp = @Rok_Dosp, DevIznos = @DevIznos, Paleti = @Paleti, TekstPred = @TekstPred,
    Usluzna = @Usluzna, Sifra_Pat = @Sifra_Pat, Paritet = @Paritet, Izn_Prevoz = @Izn_Prevoz, Usl_Plakanje = @Usl_Plakanje
WHERE Sifra_oe = @Sifra_oe AND Sifra_Nar = @Sifra_Nar AND Broj_DevN = @Broj_DevN;
