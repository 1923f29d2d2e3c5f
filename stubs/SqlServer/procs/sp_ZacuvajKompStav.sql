-- Stand-in for SQL Server: procedure sp_ZacuvajKompStav, one line of the compensation @Broj_komp:
-- the document (unit, type, number, its own number and date) and the amount it closes.
INSERT INTO KompStav (Broj_Komp, Sifra_oe, Sifra_dok, Broj_dok, BrojDok, Datum_dok, Dolzi, Pobaruva)
VALUES (@Broj_komp, @Sifra_oe, @Sifra_dok, @Broj_dok, @Brojdok, @Datum_dok, @Dolzi, @Pobaruva);
