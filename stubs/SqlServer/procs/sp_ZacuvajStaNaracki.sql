-- Stand-in for SQL Server: procedure sp_ZacuvajStaNaracki, one item of the order @Narid
-- (BazaNaracki.CistoDodatnoNov); @Greska 0.
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, CenaIznos,
    ImeMat, EdMera, Lokacija, Kutija_Br, Paketi, NaridOdNar, CarProc, DrugiTros, SrednaNabc, TekProdC, PrifPredlog, TekNabC,
    DokNabC, KontrSer, UcesOsn, UcesKol, UcesDod, Alt_Kolic, Kolic_BO, KolicOdZal, Sifra_CRR, Sifra_Boja, Sifra_Velic,
    Sifra_KatStatus, Ozn_Dekl)
VALUES (@Narid, @RBr, @Sifra_art, @Kolic, @DokCena, @MagCena, @POsn, @PTar, @Uces, @DanDokCena, @DanMagCena, @CenaIznos,
    @ImeMat, @EdMera, @Lokacija, @Kutija_Br, @Paketi, @NaridOdNar, @CarProc, @DrugiTros, @SrednaNabc, @TekProdC, @PrifPredlog, @TekNabC,
    @DokNabC, @KontrSer, @UcesOsn, @UcesKol, @UcesDod, @Alt_Kolic, @Kolic_BO, @KolicOdZal, @Sifra_CRR, @Sifra_Boja, @Sifra_Velic,
    @Sifra_KatStatus, @Ozn_Dekl);
SELECT 0 AS Greska;
