-- Stand-in for SQL Server: procedure SP_IzmeniDevKons (BazaKonsDok.ParamIzm, a-konsdok): a stored
-- consignment document's header changed in DevKons; its items are stored anew after it.
UPDATE DevKons SET Storno = @Storno, Identif_Br = @Identif_Br, Datum_dok = @Datum_dok, ECD = @ECD, Opis = @Opis, KojaVal = @KojaVal,
    Kurs = @Kurs, Sifra_kup = @Sifra_kup, Kto = @Kto, Sifra_nal = @Sifra_nal, Broj_nal = @Broj_nal, Swift = @Swift,
    Ispratnica = @Ispratnica, Banka = @Banka, Vozilo = @Vozilo, KojaSmetka = @KojaSmetka, TekstPosle = @TekstPosle,
    Koleti = @Koleti, Bruto = @Bruto, Neto = @Neto, Rok_Dosp = @Rok_Dosp, DevIznos = @DevIznos, Paleti = @Paleti,
    CarOzn = @CarOzn, EvCarBroj = @EvCarBroj, Datum_Mag = @Datum_Mag, Paritet = @Paritet, RezimUvoz = @RezimUvoz,
    Poteklo = @Poteklo, VlIzl = @VlIzl, ZBroj = @ZBroj, SBroj = @SBroj
WHERE Sifra_OE = @Sifra_oe AND Sifra_Dok = @Sifra_Dok AND Broj_Kons = @Broj_Kons;
