-- Stand-in for SQL Server: procedure sp_ZacuvajDevNarStavk (BazaDevNar, a-devnar): one item of a
-- foreign-currency order stored in DevNarStavk (its price in the currency and in denars). Its pallets
-- (@Paleti), declaration mark (@Ozn_Dekl), statement flag (@DaliVoIzjava), unit for the chamber of
-- commerce (@EdmSto), colour and size (@Sifra_Boja, @Sifra_Velic) are not kept: DevNarStavk has no
-- such columns.
INSERT INTO DevNarStavk (DevNarId, Sifra_Art, Kolic, DevCena, Uces, UcesOsn, UcesDod, UcesKol, CenaIznos, PTar, POsn, DenCena, ImeMat, KolicOdZal)
VALUES (@DevNarId, @Sifra_Art, @Kolic, @DevCena, @Uces, @UcesOsn, @UcesDod, @UcesKol, @CenaIznos, @PTar, @POsn, @DenCena, @ImeMat, @KolicOdZal);
