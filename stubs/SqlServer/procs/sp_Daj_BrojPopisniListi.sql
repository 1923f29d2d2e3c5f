-- Stand-in for SQL Server: procedure sp_Daj_BrojPopisniListi @Sifra_Oe, @Datum, @Broj_Od, @Broj_Do
-- (a-art_popis with a range of sheets): the numbers of the count's sheets in the range, in order.
SELECT DISTINCT l.Broj
FROM LPopis l JOIN Popis p ON p.IDPopis = l.IDPopis
WHERE p.Sifra_Oe = @Sifra_Oe AND date(p.Datum) = date(@Datum) AND l.Broj BETWEEN @Broj_Od AND @Broj_Do
ORDER BY l.Broj;
