-- Stand-in for SQL Server: procedure sp_ZacuvajDokrZb (BazaDokrZb.ParamOpst): a new collective
-- invoice header; answers @DokrZbID.
-- @DokrZbID: the output, answered by the SELECT below.
INSERT INTO DokrZb (Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Rok_Dosp, Sifra_Kup, Sifra_Obj, Sifra_Pat, Kasa, Kto, Toc200,
    Danok1, Danok2, Identif_Br, Opis, KojaSmetka, SpecFormaPec, Sifra_Prev, Datum_Ispor, Sifra_Nal)
VALUES (CAST(@Sifra_OE AS INTEGER), CAST(@Sifra_Dok AS INTEGER), @Broj_Dok, @Datum_Dok, @Rok_Dosp, @Sifra_Kup, @Sifra_Obj, @Sifra_Pat,
    @Kasa, @Kto, @Toc200, @Danok1, @Danok2, @Identif_Br, @Opis, @KojaSmetka, @SpecFormaPec, @Sifra_Prev, @Datum_Ispor, @Sifra_Nal);
SELECT last_insert_rowid() AS DokrZbID;
