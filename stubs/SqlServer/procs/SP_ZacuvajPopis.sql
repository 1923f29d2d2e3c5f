-- Stand-in for SQL Server: procedure SP_ZacuvajPopis, a new stock-count header of a unit on a
-- day; IDPopis is the next number.
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Sifra_dokK, Sifra_dokV, Broj_dok_k, Broj_dok_v, Sifra_Kup)
VALUES ((SELECT IFNULL(MAX(IDPopis), 0) + 1 FROM Popis), CAST(@Sifra_OE AS INTEGER), date(@Datum), @Opis, @Celosen, @Zatvoren, @Izmenet,
        @Sifra_dokK, @Sifra_dokV, @Broj_dok_k, @Broj_dok_v, @Sifra_Kup);
