-- Stand-in for SQL Server: procedure sp_IzmeniDokrZb (BazaDokrZb.ParamOpst): changes a stored
-- collective invoice header; its items are written again after sp_BrisiDokrZbSta.
UPDATE DokrZb SET Datum_Dok = @Datum_Dok, Rok_Dosp = @Rok_Dosp, Sifra_Kup = @Sifra_Kup, Sifra_Obj = @Sifra_Obj,
    Sifra_Pat = @Sifra_Pat, Kasa = @Kasa, Kto = @Kto, Toc200 = @Toc200, Danok1 = @Danok1, Danok2 = @Danok2,
    Identif_Br = @Identif_Br, Opis = @Opis, KojaSmetka = @KojaSmetka, SpecFormaPec = @SpecFormaPec,
    Sifra_Prev = @Sifra_Prev, Datum_Ispor = @Datum_Ispor, Sifra_Nal = @Sifra_Nal
WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_Dok = @Broj_Dok;
