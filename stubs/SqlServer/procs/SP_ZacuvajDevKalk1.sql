-- Stand-in for SQL Server: procedure SP_ZacuvajDevKalk1 (BazaDevKalk.ParamNov, a-devkalk): a new
-- foreign-currency calculation's header stored in DevKalk (seed/94-menadzment.sql); @DevKalkID and
-- @Broj_Kalk (the number typed, or the unit's next one of the type when none) come back.
INSERT INTO DevKalk (Sifra_oe, Sifra_Dok, Broj_kalk, Storno, Datum_dok, ECD, Opis, KojaVal, Kurs, Sifra_nal, Broj_nal, Broj_dok,
    TrosVoMatFak, NeFaktTros, NeFaktDanok1, NeFaktDanok2, Danok1Opc, Danok2Opc, Prelevman, Prevoz, Osiguruv, Spedicija,
    BProvizija, Carina, Drugo, PrevozPoTez, Kalo, Kasa, Akciza)
SELECT @Sifra_oe, @Sifra_Dok, CASE WHEN IFNULL(@Broj_Kalk, 0) > 0 THEN @Broj_Kalk
         ELSE (SELECT IFNULL(MAX(Broj_kalk), 0) + 1 FROM DevKalk WHERE Sifra_oe = @Sifra_oe AND Sifra_Dok = @Sifra_Dok) END,
    @Storno, @Datum_dok, @ECD, @Opis, @KojaVal, @Kurs, @Sifra_nal, @Broj_nal, @Broj_Dok, @TrosVoMatFak, @NeFaktTros,
    @NeFaktDanok1, @NeFaktDanok2, @Danok1Opc, @Danok2Opc, @Prelevman, @Prevoz, @Osiguruv, @Spedicija, @BProvizija,
    @Carina, @Drugo, @PrevozPoTez, @Kalo, @Kasa, @Akciza;
SELECT DevKalkID AS DevKalkID, Broj_kalk AS Broj_Kalk FROM DevKalk WHERE DevKalkID = last_insert_rowid();
