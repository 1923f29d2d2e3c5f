-- Stand-in for SQL Server: procedure SP_IzmeniNaracki, the changed header of a stored order
-- (BazaNaracki.ParamOpst); its items are written again after sp_BrisiStaNarac.
UPDATE Naracki SET Identif_Br = @identif_br, Sifra_Kup = @Sifra_Kup, Sifra_Obj = @Sifra_obj, Datum_nar = @Datum_nar,
    Uces = @Uces, Kasa = @Kasa, Rok = @rok, Sifra_Pat = @Sifra_Pat, Kurs = @Kurs, KojaVal = @KojaVal, Toc200 = @Toc200,
    DanDokCena = @Dandokcena, DanMagCena = @DanMagCena, CenaIznos = @CenaIznos, TekstPosle = @tekstposle, TekstPred = @TekstPred,
    Sifra_Nivo = @Sifra_Nivo, SiteTros = @SiteTros, Prevoz = @Prevoz, Osiguruv = @Osiguruv, Carina = @Carina,
    Spedicija = @Spedicija, Smena = @Smena, KojaSmetka = @KojaSmetka, IzmenetPoslePec = @IzmenetPoslePec, PlakOpis = @PlakOpis,
    Dat_Ocek = @Dat_Ocek, Dat_Pristig = @Dat_Pristig, Dat_Utov = @Dat_Utov, Vet_Broj = @Vet_Broj, Dat_Vet_Vazn = @Dat_Vet_Vazn,
    Vozilo_Kont = @Vozilo_Kont, Stat_Nar = @Stat_Nar, Broj_Proekt = @Broj_Proekt, Sifra_Prev = @Sifra_Prev,
    Datum_Izm = datetime('now', 'localtime')
WHERE Sifra_oe = @Sifra_oe AND Sifra_nar = @Sifra_nar AND Broj_nar = @Broj_nar;
