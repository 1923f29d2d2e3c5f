-- Stand-in for SQL Server: procedure SP_IzmeniPopis, changes the stock-count header of a unit on a day.
UPDATE Popis SET Opis = @Opis, Celosen = @Celosen, Zatvoren = @Zatvoren, Izmenet = @Izmenet, Sifra_dokK = @Sifra_dokK,
       Sifra_dokV = @Sifra_dokV, Broj_dok_k = @Broj_dok_k, Broj_dok_v = @Broj_dok_v, Sifra_Kup = @Sifra_Kup
WHERE Sifra_Oe = CAST(@Sifra_OE AS INTEGER) AND date(Datum) = date(@Datum);
