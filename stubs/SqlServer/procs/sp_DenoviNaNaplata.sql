-- Stand-in for SQL Server: procedure sp_DenoviNaNaplata (IzvKomerc.ProdNaplPoKomint,
-- a-prodnapl_komint): sales and collection by buyer from the financial documents (ANFINDOK,
-- Sifra_Za 1) dated @Datum_Od .. @Datum_Do: invoiced (Dolzi), paid (Pobaruva), still owed, the
-- average agreed term (Rok) of the invoices and the days their closed payments (Zatv) took,
-- weighted by the amount; filtered by unit, buyers, buyer type and representative; in the order
-- @Podred (A name, V invoiced value, otherwise code), the first @Kolku.
WITH Fak AS (
    SELECT f.Sifra_Kup, f.AnID, f.Dolzi, f.Pobaruva, f.Rok, f.Datum_Dok
    FROM ANFINDOK f
    LEFT JOIN Komint m ON m.Sifra_Kup = f.Sifra_Kup
    WHERE f.Sifra_Za = '1' AND f.Sifra_Kup IS NOT NULL
      AND (@Sifra_OE IS NULL OR f.Sifra_OE = @Sifra_OE)
      AND (@Datum_Od IS NULL OR date(f.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(f.Datum_Dok) <= date(@Datum_Do))
      AND (@Sifra_Kup_Od IS NULL OR f.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR f.Sifra_Kup <= @Sifra_Kup_Do)
      AND (@TipKup IS NULL OR m.TipKup = @TipKup) AND (@Sifra_Pat IS NULL OR f.Sifra_Pat = @Sifra_Pat)
)
SELECT f.Sifra_Kup AS Sifra_Kup, COALESCE(m.ImeKup, '') AS ImeKup,
       ROUND(SUM(f.Dolzi), 2) AS Fakturirano, ROUND(SUM(f.Pobaruva), 2) AS Naplateno, ROUND(SUM(f.Dolzi - f.Pobaruva), 2) AS Dolg,
       ROUND(AVG(CASE WHEN f.Dolzi <> 0 THEN f.Rok END), 0) AS ProsRok,
       (SELECT ROUND(SUM(z.Iznos * (julianday(date(u.Datum_Dok)) - julianday(date(a.Datum_Dok)))) / NULLIF(SUM(z.Iznos), 0), 1)
        FROM Zatv z JOIN Fak a ON a.AnID IN (z.AnId1, z.AnId2) AND a.Dolzi <> 0
        JOIN ANFINDOK u ON u.AnID IN (z.AnId1, z.AnId2) AND u.AnID <> a.AnID
        WHERE a.Sifra_Kup = f.Sifra_Kup) AS DenoviNaplata
FROM Fak f
LEFT JOIN Komint m ON m.Sifra_Kup = f.Sifra_Kup
GROUP BY f.Sifra_Kup
ORDER BY CASE @Podred WHEN 'A' THEN ImeKup WHEN 'S' THEN f.Sifra_Kup END, CASE WHEN @Podred = 'V' THEN -Fakturirano END, f.Sifra_Kup
LIMIT COALESCE(@Kolku, -1);
