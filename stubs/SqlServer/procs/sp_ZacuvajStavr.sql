-- Stand-in for SQL Server: procedure sp_ZacuvajStavr, one item of the material document @dokrid
-- (BazaDokr.CistoDodatnoNov): the parameters as sent, the client and date from the header.
-- @StaviNabcKata 'D' (put the receipt's purchase price into the catalogue) comes only for the units and
-- types the site's settings orgnabckat1..4 / tipdnabckat1..4 name, which the stand-in's Konfig does not
-- keep, so it is always 'N'; @DaliCenaSoa is the document's flag the program decided that by.
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, Sifra_Prim, Imadodatna, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl,
    Kolic, Cena, DokCena, MagCena, NabCena, POsn, POsnPren, PTar, Uces, DanDokCena, DanMagCena, CenaIznos, Kod_Danok, Tros,
    KontrSer, ImeMat, EdMera, Dobav, KaloProc, Sifra_CRR, UcesOsn, UcesKol, UcesDod, Proc_Rand, Alt_Kolic, TrsCena,
    NabCenaZadad, BrAmbal, NarID, TokenKontr, Sifra_Art_Paket, Kolku_Akcii)
SELECT @dokrid, @Sifra_oe, @Sifra_dok, @Broj_Dok, @Sifra_Prim, @Imadodatna, @RBr, @Datum_Dok, @Sifra_art,
    (SELECT Sifra_Kup FROM Dokr WHERE DokrID = @dokrid), @VlIzl,
    @Kolic, @DokCena, @DokCena, @MagCena, @NabCena, @POsn, @POsnPren, @PTar, @Uces, @DanDokCena, @DanMagCena, @CenaIznos, @Kod_Danok, @Tros,
    @KontrSer, @ImeMat, @EdMera, @Dobav, @KaloProc, @Sifra_CRR, @UcesOsn, @UcesKol, @UcesDod, @Proc_Rand, @Alt_Kolic, @TrsCena,
    @NabCenaZadad, @BrAmbal, @NarID, @TokenKontr, @Sifra_Art_Paket, @Kolku_Akcii;
