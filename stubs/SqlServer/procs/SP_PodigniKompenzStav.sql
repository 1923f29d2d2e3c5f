-- Stand-in for SQL Server: procedure SP_PodigniKompenzStav, the lines of one compensation.
SELECT Sifra_oe, Sifra_dok, Broj_dok, BrojDok, Datum_dok, IFNULL(Dolzi, 0) AS Dolzi, IFNULL(Pobaruva, 0) AS Pobaruva
FROM KompStav WHERE Broj_Komp = @Broj_komp ORDER BY rowid;
