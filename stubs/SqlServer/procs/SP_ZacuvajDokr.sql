-- Stand-in for SQL Server: procedure SP_ZacuvajDokr, a new material document header (BazaDokr.ParamOpst;
-- the transfer screens and the register send the same parameters). A number already taken in the
-- unit and type gets the next free one, unless @Maxobidi = 1 (one try only): then the insert fails.
-- Answers @dokrid and @Broj_Dok. What to print (@Pec_Dok), the number of copies (@Br_Kopii) and the
-- operator's option (@OperatorOpc) are print settings the stand-in's Dokr keeps no column for.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, Sifra_Prim, Imadodatna, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Identif_Br,
    Ispratnica, Opis, Sifra_Kup, Sifra_Obj, Sifra_Mest, Datum_dok, Uces, Kasa, KasaPoDDV, Rok, Sifra_Pat, SerBr, KojaSmetka,
    Kto, Kurs, KojaVal, Toc200, Marza, Magvr, MagvrDan, Danok1, Danok2, Pdanok1, Pdanok2, PTrosok, DanDokCena, DanMagCena,
    CenaIznos, ProcMarza, TekstPosle, TekstPred, Kod_Danok, Sifra_Nivo, Blokiran, Sifra_OeNar, Sifra_Nar, Broj_Nar, Izrab_Nar,
    Spremil, Usluzna, Spec_Forma_Pec, Sifra_Div, DodadenNa, Sifra_Prev, Likvid, Plat_PerDan, Proc_PerDan, DogBr, Sifra_Kor,
    Broj_Proekt, Datum_Ispor, AltBroj, SSCC_Oznaka, VoBrNal_Glk, Sifra_Mas, DokrIDDrFirma)
SELECT @Sifra_oe, @Sifra_dok,
    CASE WHEN NOT EXISTS (SELECT 1 FROM Dokr WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_dok AND Broj_dok = @Broj_Dok) THEN @Broj_Dok
         WHEN @Maxobidi = 1 THEN NULL
         ELSE (SELECT MAX(Broj_dok) + 1 FROM Dokr WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_dok) END,
    @Sifra_Prim, @Imadodatna, @vlizl, @Sifra_Za, @Sifra_nal, @Broj_nal, @identif_br,
    @Ispratnica, @Opis, @Sifra_Kup, @Sifra_obj, @Sifra_mest, @Datum_dok, @Uces, @Kasa, @KasaPoDDV, @rok, @Sifra_Pat, @SerBr, @KojaSmetka,
    @kto, @Kurs, @KojaVal, @Toc200, @Marza, @Magvr, @Magvrdan, @Danok1, @Danok2, @Pdanok1, @Pdanok2, @PTrosok, @Dandokcena, @DanMagCena,
    @CenaIznos, @ProcMarza, @tekstposle, @TekstPred, @Kod_danok, @Sifra_Nivo, @Blokiran, @Sifra_OeNar, @Sifra_Nar, @Broj_Nar, @Izrab_Nar,
    @Spremil, @Usluzna, @Spec_Forma_Pec, @Sifra_Div, @DodadenNa, @Sifra_Prev, @Likvid, @Plat_PerDan, @Proc_PerDan, @DogBr, @Sifra_Kor,
    @Broj_Proekt, IFNULL(@Datum_Ispor, @Datum_dok), @AltBroj, @SSCC_Oznaka, @VoBrNal_Glk, @Sifra_Mas, @DokrIDDrFirma;
SELECT DokrID AS dokrid, Broj_dok AS Broj_Dok FROM Dokr WHERE DokrID = last_insert_rowid();
