-- Stand-in for SQL Server: procedure SP_ZacuvajDevFra (BazaDevFra.ParamNov, a-devfri): a new
-- foreign-currency invoice's header stored in DevFra (seed/94-menadzment.sql); @DevFraID and
-- @Broj_Devf (the number typed, or the unit's next one of the type when none) come back.
INSERT INTO DevFra (Sifra_oe, Sifra_dok, Broj_DevF, Storno, Identif_Br, Datum_dok, ECD, Opis, KojaVal, Kurs, Sifra_Kup, Kto, Sifra_nal,
    Broj_nal, Broj_Dok, Swift, Ispratnica, Banka, Vozilo, KojaSmetka, TekstPosle, Koleti, Bruto, Neto, Rok_Dosp, DevIznos, Paleti,
    TekstPred, Usluzna, DenLogo, Paritet, Izn_Prevoz, Sifra_Pat, Sifra_OeNar, Sifra_Nar, Broj_Nar, Sifra_Obj)
SELECT @Sifra_oe, @Sifra_Dok, CASE WHEN IFNULL(@Broj_DevF, 0) > 0 THEN @Broj_DevF
         ELSE (SELECT IFNULL(MAX(Broj_DevF), 0) + 1 FROM DevFra WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_Dok) END,
    @Storno, @Ekst_Br, @Datum_dok, @ECD, @Opis, @KojaVal, @Kurs, @Sifra_kup, @Kto, @Sifra_nal, @Broj_nal, @Broj_Dok, @Swift,
    @Ispratnica, @Banka, @Vozilo, @KojaSmetka, @TekstPosle, @Koleti, @Bruto, @Neto, @Rok_Dosp, @DevIznos, @Paleti, @TekstPred,
    @Usluzna, @DenLogo, @Paritet, @Izn_Prevoz, @Sifra_Pat, @Sifra_OeNar, @Sifra_Nar, @Broj_Nar, @Sifra_Obj;
SELECT DevFraID AS DevFraID, Broj_DevF AS Broj_Devf FROM DevFra WHERE DevFraID = last_insert_rowid();
