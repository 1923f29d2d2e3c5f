-- Stand-in for SQL Server: procedure sp_SpecifikacijaNaKomintenti (IzvFin.SpecKomintNaplata,
-- PodgSpecKomNaplata a-speckom_zanaplata: the specification of clients for collection): each
-- client's open amount as buyer (what it owes) and as supplier (what it is owed), view KomintDok,
-- and what is left to collect after offsetting them; by document date, client range and accounts.
SELECT Sifra_Kup, ImeKup, SUM(Kup) AS Pobaruvanja, SUM(Dob) AS Obvrski, SUM(Kup) - SUM(Dob) AS ZaNaplata
FROM (SELECT Sifra_Kup, ImeKup,
             CASE WHEN Sifra_Za = '1' THEN Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) ELSE 0 END AS Kup,
             CASE WHEN Sifra_Za = '2' THEN Pobaruva - Plateno_Pobar - (Dolzi - Plateno_Dolzi) ELSE 0 END AS Dob
      FROM KomintDok
      WHERE (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
        AND (@Sifra_Kup_Od IS NULL OR Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR Sifra_Kup <= @Sifra_Kup_Do)
        AND (@KoiKta IS NULL OR Izvor = 'M' OR ',' || replace(replace(@KoiKta, '''', ''), ' ', '') || ',' LIKE '%,' || Kto || ',%'))
GROUP BY Sifra_Kup, ImeKup
HAVING SUM(Kup) <> 0 OR SUM(Dob) <> 0
ORDER BY Sifra_Kup;
