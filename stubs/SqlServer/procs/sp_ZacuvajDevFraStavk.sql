-- Stand-in for SQL Server: procedure sp_ZacuvajDevFraStavk (BazaDevFra.CistoDodatnoNov, a-devfri):
-- one item of a foreign-currency invoice stored in DevFraStavk (its price in the currency and in
-- denars); @DaliVoIzjava and @EdmSto only when the screen sends them.
INSERT INTO DevFraStavk (DevFraID, Sifra_Art, Kolic, DevCena, Uces, UcesOsn, UcesDod, UcesKol, CenaIznos, PTar, POsn, DenCena, ImeMat,
    KontrSer, MagCena, Paleti, Alt_Kolic, Dobav, DaliVoIzjava, EdmSto)
VALUES (@DevFraID, @Sifra_Art, @Kolic, @DevCena, @Uces, @UcesOsn, @UcesDod, @UcesKol, @CenaIznos, @PTar, @POsn, @DenCena, @ImeMat,
    @KontrSer, @MagCena, @Paleti, @Alt_Kolic, @Dobav, @DaliVoIzjava, @EdmSto);
