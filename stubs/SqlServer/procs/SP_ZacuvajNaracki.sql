-- Stand-in for SQL Server: procedure SP_ZacuvajNaracki, a new order or pro-forma header
-- (BazaNaracki.ParamOpst). A number already taken in the unit and type gets the next free one,
-- unless @Maxobidi = 1. Answers @narid and @Broj_nar.
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Identif_Br, Sifra_Kup, Sifra_Obj, Datum_nar, Uces, Kasa, Rok, Sifra_Pat,
    Kurs, KojaVal, Toc200, DanDokCena, DanMagCena, CenaIznos, TekstPosle, TekstPred, Sifra_Nivo, SiteTros, Prevoz, Osiguruv,
    Carina, Spedicija, Smena, KojaSmetka, PlakOpis, Dat_Ocek, Dat_Pristig, Dat_Utov, Vet_Broj, Dat_Vet_Vazn, Vozilo_Kont,
    Stat_Nar, Broj_Proekt, Sifra_Prev, Dat_Isporaka)
SELECT @Sifra_oe, @Sifra_nar,
    CASE WHEN NOT EXISTS (SELECT 1 FROM Naracki WHERE Sifra_oe = @Sifra_oe AND Sifra_nar = @Sifra_nar AND Broj_nar = @Broj_nar) THEN @Broj_nar
         WHEN @Maxobidi = 1 THEN NULL
         ELSE (SELECT MAX(Broj_nar) + 1 FROM Naracki WHERE Sifra_oe = @Sifra_oe AND Sifra_nar = @Sifra_nar) END,
    @identif_br, @Sifra_Kup, @Sifra_obj, @Datum_nar, @Uces, @Kasa, @rok, @Sifra_Pat,
    @Kurs, @KojaVal, @Toc200, @Dandokcena, @DanMagCena, @CenaIznos, @tekstposle, @TekstPred, @Sifra_Nivo, @SiteTros, @Prevoz, @Osiguruv,
    @Carina, @Spedicija, @Smena, @KojaSmetka, @PlakOpis, @Dat_Ocek, @Dat_Pristig, @Dat_Utov, @Vet_Broj, @Dat_Vet_Vazn, @Vozilo_Kont,
    @Stat_Nar, @Broj_Proekt, @Sifra_Prev, @Datum_nar;
SELECT NarID AS narid, Broj_nar AS Broj_nar FROM Naracki WHERE NarID = last_insert_rowid();
