-- Stand-in for SQL Server: procedure sp_PodigniDokrZb @Sifra_OE, @Sifra_Dok, @Broj_Dok (BazaDokrZb.Smesti):
-- a stored collective invoice header; no row when it is not stored.
SELECT DokrZbID, Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Rok_Dosp, Sifra_Kup, Sifra_Obj, Sifra_Pat, Kasa, Kto, Toc200,
       Danok1, Danok2, Identif_Br, Opis, KojaSmetka, SpecFormaPec, Sifra_Prev, Datum_Ispor, Sifra_Nal, Broj_Nal
FROM DokrZb WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_Dok = @Broj_Dok;
