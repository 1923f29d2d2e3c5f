-- Stand-in for SQL Server: procedure SP_ZacuvajDevKons (BazaKonsDok.ParamNov, a-konsdok): a new
-- consignment document's header stored in DevKons (seed/98l-menodob.sql); @DevkonsID and @Broj_Kons
-- (the number typed, or the unit's next one of the type when none) come back.
INSERT INTO DevKons (Sifra_OE, Sifra_Dok, Broj_Kons, Storno, Identif_Br, Datum_dok, ECD, Opis, KojaVal, Kurs, Sifra_kup, Kto,
    Sifra_nal, Broj_nal, Swift, Ispratnica, Banka, Vozilo, KojaSmetka, TekstPosle, Koleti, Bruto, Neto, Rok_Dosp, DevIznos,
    Paleti, CarOzn, EvCarBroj, Datum_Mag, Paritet, RezimUvoz, Poteklo, VlIzl, ZBroj, SBroj)
SELECT @Sifra_oe, @Sifra_Dok, CASE WHEN IFNULL(@Broj_Kons, 0) > 0 THEN @Broj_Kons
         ELSE (SELECT IFNULL(MAX(Broj_Kons), 0) + 1 FROM DevKons WHERE Sifra_OE = @Sifra_oe AND Sifra_Dok = @Sifra_Dok) END,
    @Storno, @Identif_Br, @Datum_dok, @ECD, @Opis, @KojaVal, @Kurs, @Sifra_kup, @Kto, @Sifra_nal, @Broj_nal, @Swift, @Ispratnica,
    @Banka, @Vozilo, @KojaSmetka, @TekstPosle, @Koleti, @Bruto, @Neto, @Rok_Dosp, @DevIznos, @Paleti, @CarOzn, @EvCarBroj,
    @Datum_Mag, @Paritet, @RezimUvoz, @Poteklo, @VlIzl, @ZBroj, @SBroj;
SELECT DevkonsID AS DevkonsID, Broj_Kons AS Broj_Kons FROM DevKons WHERE DevkonsID = last_insert_rowid();
