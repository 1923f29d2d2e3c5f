-- Stand-in for SQL Server: procedure sp_ZacuvajDevStavk (BazaDevKalk.CistoDodatnoNov, a-devkalk):
-- one item of a foreign-currency calculation stored in DevStavk (price in the currency, the costs
-- spread on a unit, the purchase and sale prices in denars).
INSERT INTO DevStavk (Sifra_oe, Sifra_Dok, Broj_kalk, Sifra_Art, Kolic, DevCena, Uces, CenaIznos, PTar, POsn, CarBroj, CarProc,
    Prelevman, TrPredCar, TrPoCar, ProdCena, DanProdCena, NabCena, EdPlatDan, EdTrosok, KaloProc, EdPrelevman, EdSpedicija,
    EdBankProviz, EdKalo, DrugiTros, Carina, KontrSer, FaktKolic, Alt_Kolic, SpecCena)
VALUES (@Sifra_oe, @Sifra_Dok, @Broj_Kalk, @Sifra_Art, @Kolic, @DevCena, @Uces, @CenaIznos, @PTar, @POsn, @CarBroj, @CarProc,
    @Prelevman, @TrPredCar, @TrPoCar, @ProdCena, @DanProdCena, @NabCena, @EdPlatDan, @EdTrosok, @KaloProc, @EdPrelevman,
    @EdSpedicija, @EdBankProviz, @EdKalo, @DrugiTros, @Carina, @KontrSer, @FaktKolic, @Alt_Kolic, @SpecCena);
