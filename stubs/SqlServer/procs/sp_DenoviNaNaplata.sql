-- Stand-in for SQL Server: procedure sp_DenoviNaNaplata (IzvKomerc.ProdNaplPoKomint,
-- a-prodnapl_komint): sales and collection by buyer from the financial documents (ANFINDOK,
-- Sifra_Za 1, of the types @TipDokProd if given) dated @Datum_Od .. @Datum_Do: invoiced (Dolzi),
-- paid (Pobaruva), still owed, the average agreed term (Rok) of the invoices and the days their
-- closed payments (Zatv) took, weighted by the amount; filtered by unit (@Sifra_OE or the list
-- @KoiOE), buyers (range, type, kind @Sifra_Tip, towns, regions, divisions @Pod1..5, client groups
-- @GrKup) and representative (the document's, with @KomercKako T the buyer's present one); in the
-- order @Podred (A name, V invoiced value, otherwise code), the first @Kolku. The financial
-- documents keep no entry date, so @PoKojDatum V ("Datum vnes") dates them by the document, and no
-- articles, so @GrArt has nothing to select.
WITH Fak AS (
    SELECT f.Sifra_Kup, f.AnID, f.Dolzi, f.Pobaruva, f.Rok, f.Datum_Dok
    FROM ANFINDOK f
    LEFT JOIN Komint m ON m.Sifra_Kup = f.Sifra_Kup
    WHERE f.Sifra_Za = '1' AND f.Sifra_Kup IS NOT NULL
      AND (@Sifra_OE IS NULL OR f.Sifra_OE = @Sifra_OE)
      AND (@Datum_Od IS NULL OR date(f.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(f.Datum_Dok) <= date(@Datum_Do))
      AND (@Sifra_Kup_Od IS NULL OR f.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR f.Sifra_Kup <= @Sifra_Kup_Do)
      AND (@TipKup IS NULL OR m.TipKup = @TipKup)
      AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE f.Sifra_Pat END AS INT) = CAST(@Sifra_Pat AS INT))
      AND (@KoiOE IS NULL OR instr(',' || replace(replace(@KoiOE, '''', ''), ' ', '') || ',', ',' || f.Sifra_OE || ',') > 0)
      AND (@TipDokProd IS NULL OR instr(',' || replace(replace(@TipDokProd, '''', ''), ' ', '') || ',', ',' || f.Sifra_Dok || ',') > 0)
      AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
      AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
      AND (@Sifra_Tip IS NULL OR CAST(m.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT))
      AND (@GrKup IS NULL OR m.Sifra_Kup IN (SELECT Sifra_Kup FROM SGrKupObj WHERE Sif_GrKup = @GrKup))
      AND (@Pod1 IS NULL OR CAST(m.Kdrugo1 AS INT) = CAST(@Pod1 AS INT)) AND (@Pod2 IS NULL OR CAST(m.Kdrugo2 AS INT) = CAST(@Pod2 AS INT))
      AND (@Pod3 IS NULL OR CAST(m.Kdrugo3 AS INT) = CAST(@Pod3 AS INT)) AND (@Pod4 IS NULL OR CAST(m.Kdrugo4 AS INT) = CAST(@Pod4 AS INT))
      AND (@Pod5 IS NULL OR CAST(m.Kdrugo5 AS INT) = CAST(@Pod5 AS INT))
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
