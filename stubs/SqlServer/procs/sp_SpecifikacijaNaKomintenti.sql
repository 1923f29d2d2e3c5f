-- Stand-in for SQL Server: procedure sp_SpecifikacijaNaKomintenti (IzvFin.SpecKomintNaplata,
-- PodgSpecKomNaplata a-speckom_zanaplata: the specification of clients for collection): each
-- client's open amount as buyer (what it owes) and as supplier (what it is owed), view KomintDok,
-- and what is left to collect after offsetting them; by document date, client range, accounts, the
-- client's divisions @Pod1..5 (lists of Komint.Kdrugo1..5) and the documents' division @Sifra_Div.
-- @ParalelnaBaza, @Baza2 and @PrikaziZaedno are named only: they bring in a parallel database's
-- clients (Konfig Paralelna_Baza), and there is none here.
SELECT Sifra_Kup, ImeKup, SUM(Kup) AS Pobaruvanja, SUM(Dob) AS Obvrski, SUM(Kup) - SUM(Dob) AS ZaNaplata
FROM (SELECT k.Sifra_Kup, k.ImeKup,
             CASE WHEN Sifra_Za = '1' THEN Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) ELSE 0 END AS Kup,
             CASE WHEN Sifra_Za = '2' THEN Pobaruva - Plateno_Pobar - (Dolzi - Plateno_Dolzi) ELSE 0 END AS Dob
      FROM KomintDok k LEFT JOIN Komint m ON m.Sifra_Kup = k.Sifra_Kup
      WHERE (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
        AND (@Sifra_Kup_Od IS NULL OR k.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR k.Sifra_Kup <= @Sifra_Kup_Do)
        AND (@KoiKta IS NULL OR Izvor = 'M' OR ',' || replace(replace(@KoiKta, '''', ''), ' ', '') || ',' LIKE '%,' || Kto || ',%')
        AND (@Pod1 IS NULL OR instr(',' || replace(replace(@Pod1, '''', ''), ' ', '') || ',', ',' || CAST(m.Kdrugo1 AS INT) || ',') > 0)
        AND (@Pod2 IS NULL OR instr(',' || replace(replace(@Pod2, '''', ''), ' ', '') || ',', ',' || CAST(m.Kdrugo2 AS INT) || ',') > 0)
        AND (@Pod3 IS NULL OR instr(',' || replace(replace(@Pod3, '''', ''), ' ', '') || ',', ',' || CAST(m.Kdrugo3 AS INT) || ',') > 0)
        AND (@Pod4 IS NULL OR instr(',' || replace(replace(@Pod4, '''', ''), ' ', '') || ',', ',' || CAST(m.Kdrugo4 AS INT) || ',') > 0)
        AND (@Pod5 IS NULL OR instr(',' || replace(replace(@Pod5, '''', ''), ' ', '') || ',', ',' || CAST(m.Kdrugo5 AS INT) || ',') > 0)
        AND (@Sifra_Div IS NULL OR CAST(k.Sifra_Div AS INT) = CAST(@Sifra_Div AS INT)))
GROUP BY Sifra_Kup, ImeKup
HAVING SUM(Kup) <> 0 OR SUM(Dob) <> 0
ORDER BY Sifra_Kup;
