-- Stand-in for SQL Server: procedure sp_PodigniRutiZaDatum @Sifra_Pat, @Datum: a salesman's route for
-- a day (a-rutizadatum, BazaRutiZaDatum): the key from the first row (no row: a new route), then its
-- clients in order with name and address.
SELECT r.Sifra_Pat, r.Datum, r.Rbr, r.Sifra_Kup, k.ImeKup, r.Sifra_Obj, '' AS ImeObj, k.Adresa
FROM RutiZaDatum r LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup
WHERE r.Sifra_Pat = rtrim(@Sifra_Pat) AND date(r.Datum) = date(@Datum)
ORDER BY r.Rbr;
