-- Stand-in for SQL Server: procedure SP_IzmeniDokr, the changed header of a stored material document
-- (BazaDokr.ParamOpst for a change: the key, @novprima / @novdava for a transfer's other unit, and
-- the header's fields). The items are written again by sp_ZacuvajStavr after sp_BrisiStavr_Site.
UPDATE Dokr SET Sifra_Prim = CASE WHEN @novprima IS NULL THEN Sifra_Prim ELSE @novprima END,
    VlIzl = @vlizl, Sifra_Za = @Sifra_Za, Sifra_nal = @Sifra_nal, Broj_nal = @Broj_nal, Identif_Br = @identif_br,
    Ispratnica = @Ispratnica, Opis = @Opis, Sifra_Kup = @Sifra_Kup, Sifra_Obj = @Sifra_obj, Sifra_Mest = @Sifra_mest,
    Datum_dok = @Datum_dok, Uces = @Uces, Kasa = @Kasa, KasaPoDDV = @KasaPoDDV, Rok = @rok, Sifra_Pat = @Sifra_Pat,
    SerBr = @SerBr, KojaSmetka = @KojaSmetka, Kto = @kto, Kurs = @Kurs, KojaVal = @KojaVal, Toc200 = @Toc200, Marza = @Marza,
    Magvr = @Magvr, MagvrDan = @Magvrdan, Danok1 = @Danok1, Danok2 = @Danok2, Pdanok1 = @Pdanok1, Pdanok2 = @Pdanok2,
    PTrosok = @PTrosok, DanDokCena = @Dandokcena, DanMagCena = @DanMagCena, CenaIznos = @CenaIznos, ProcMarza = @ProcMarza,
    TekstPosle = @tekstposle, TekstPred = @TekstPred, Kod_Danok = @Kod_danok, Sifra_Nivo = @Sifra_Nivo, Blokiran = @Blokiran,
    Sifra_OeNar = @Sifra_OeNar, Sifra_Nar = @Sifra_Nar, Broj_Nar = @Broj_Nar, Izrab_Nar = @Izrab_Nar, Spremil = @Spremil,
    Usluzna = @Usluzna, Spec_Forma_Pec = @Spec_Forma_Pec, Sifra_Div = @Sifra_Div, DodadenNa = @DodadenNa, Sifra_Prev = @Sifra_Prev,
    Likvid = @Likvid, Plat_PerDan = @Plat_PerDan, Proc_PerDan = @Proc_PerDan, DogBr = @DogBr, Sifra_Kor = @Sifra_Kor,
    Broj_Proekt = @Broj_Proekt, Datum_Ispor = IFNULL(@Datum_Ispor, @Datum_dok), AltBroj = @AltBroj, SSCC_Oznaka = @SSCC_Oznaka,
    VoBrNal_Glk = @VoBrNal_Glk, Sifra_Mas = @Sifra_Mas
WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_dok AND Broj_dok = @Broj_Dok;
