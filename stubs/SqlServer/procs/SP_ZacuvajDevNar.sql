-- Stand-in for SQL Server: procedure SP_ZacuvajDevNar (BazaDevNar.ParamNov, a-devnar): a new
-- foreign-currency order's header stored in DevNar (seed/94-menadzment.sql); @DevNarId and
-- @Broj_DevN (the number typed, or the unit's next one of the type when none) come back.
INSERT INTO DevNar (Sifra_oe, Sifra_Nar, Broj_DevN, Storno, Identif_Br, Datum_Nar, ECD, Opis, KojaVal, Kurs, Sifra_Kup, Kto, Sifra_nal,
    Broj_nal, Broj_Nar, Swift, Ispratnica, Banka, Vozilo, KojaSmetka, TekstPosle, Koleti, Bruto, Neto, Rok_Dosp, DevIznos, Paleti,
    TekstPred, Usluzna, Sifra_Pat, Paritet, Izn_Prevoz, Usl_Plakanje)
SELECT @Sifra_oe, @Sifra_Nar, CASE WHEN IFNULL(@Broj_DevN, 0) > 0 THEN @Broj_DevN
         ELSE (SELECT IFNULL(MAX(Broj_DevN), 0) + 1 FROM DevNar WHERE Sifra_oe = @Sifra_oe AND Sifra_Nar = @Sifra_Nar) END,
    @Storno, @Identif_Br, @Datum_Nar, @ECD, @Opis, @KojaVal, @Kurs, @Sifra_kup, @Kto, @Sifra_nal, @Broj_nal, @Broj_Nar, @Swift,
    @Ispratnica, @Banka, @Vozilo, @KojaSmetka, @TekstPosle, @Koleti, @Bruto, @Neto, @Rok_Dosp, @DevIznos, @Paleti, @TekstPred,
    @Usluzna, @Sifra_Pat, @Paritet, @Izn_Prevoz, @Usl_Plakanje;
SELECT DevNarId AS DevNarId, Broj_DevN AS Broj_DevN FROM DevNar WHERE DevNarId = last_insert_rowid();
