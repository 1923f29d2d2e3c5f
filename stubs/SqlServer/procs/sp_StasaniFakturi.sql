-- Stand-in for SQL Server: procedure sp_StasaniFakturi (IzvFin.StasaniFakt, a-stasani_fakt): the buyers'
-- financial state from the stored financial documents (ANFINDOK, Sifra_Za 1) dated in the period,
-- with the buyer range, buyer type, salesman and account: invoiced, paid, the balance and the part of
-- it that is due (invoices whose date plus term falls on or before the period's end, or today).
WITH F AS (
    SELECT f.Sifra_Kup, f.Dolzi, f.Pobaruva,
           CASE WHEN f.Dolzi <> 0 AND date(f.Datum_Dok, '+' || IFNULL(f.Rok, 0) || ' days') <= date(COALESCE(@Datum_DokDo, 'now')) THEN f.Dolzi ELSE 0 END AS Dospeano
    FROM ANFINDOK f LEFT JOIN Komint m ON m.Sifra_Kup = f.Sifra_Kup
    WHERE f.Sifra_Za = '1' AND f.Sifra_Kup IS NOT NULL
      AND (@Datum_DokOd IS NULL OR date(f.Datum_Dok) >= date(@Datum_DokOd)) AND (@Datum_DokDo IS NULL OR date(f.Datum_Dok) <= date(@Datum_DokDo))
      AND (@Sifra_KupOd IS NULL OR f.Sifra_Kup >= @Sifra_KupOd) AND (@Sifra_KupDo IS NULL OR f.Sifra_Kup <= @Sifra_KupDo)
      AND (@TipKup IS NULL OR m.TipKup = @TipKup) AND (@Sifra_Pat IS NULL OR f.Sifra_Pat = @Sifra_Pat)
      AND (@Kto IS NULL OR f.Kto = @Kto)
)
SELECT F.Sifra_Kup, COALESCE(MIN(m.ImeKup), '') AS ImeKup, ROUND(SUM(F.Dolzi), 2) AS Dolzi, ROUND(SUM(F.Pobaruva), 2) AS Pobaruva,
       ROUND(SUM(F.Dolzi - F.Pobaruva), 2) AS Saldo, ROUND(MAX(SUM(F.Dospeano) - SUM(F.Pobaruva), 0), 2) AS Dospeano
FROM F LEFT JOIN Komint m ON m.Sifra_Kup = F.Sifra_Kup
GROUP BY F.Sifra_Kup
ORDER BY F.Sifra_Kup;
