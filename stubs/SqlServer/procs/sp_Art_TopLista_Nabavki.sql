-- Stand-in for SQL Server: procedure sp_Art_TopLista_Nabavki (IzvKomerc.TopListi, a-toplistavred with
-- "Nabavki": the top list of purchases by article): the articles that came into the units (document
-- items VlIzl V, of the purchase types @TipDokNab if given) in the period, with how many documents,
-- the quantity, the average purchase price and the value (price less discount), filtered by unit
-- (@Sifra_OE or the list @KoiOE), articles, suppliers (@Kto or the range @Sifra_Kup_Od..Do), subgroup
-- and group, the suppliers' towns @Koi_Gradovi and client group @GrKup, the documents' object @Sifra_Obj
-- and salesmen @Sifra_Pat (the document's, with @KomercKako T the supplier's present one);
-- @Kolku keeps the first ones in the order @Podred: S code, A name, 1 documents, 2 quantity, anything
-- else value. Named only: @SoPodgrupi, @SoBrand, @SoPod4 (layout groupings of the same rows),
-- @ZalihaOdOE (a stock column the report adds, not kept here).
WITH V AS (
    SELECT s.Sifra_Art, COALESCE(s.DokrID, s.DokID) AS Dok, s.Kolic,
           s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) AS Vred
    FROM Stavr s
    LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
    LEFT JOIN Podgrupi g ON g.Sifra_Podg = k.Sifra_Podg
    LEFT JOIN Dokr d ON d.DokrID = s.DokrID
    LEFT JOIN Komint m ON m.Sifra_Kup = s.Sifra_Kup
    WHERE s.VlIzl = 'V'
      AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
      AND (COALESCE(@KoiOE, '') = '' OR ',' || REPLACE(@KoiOE, '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
      AND (COALESCE(@TipDokNab, '') = '' OR ',' || REPLACE(@TipDokNab, '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
      AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (COALESCE(@Kto, '') = '' OR ',' || REPLACE(@Kto, '''', '') || ',' LIKE '%,' || s.Sifra_Kup || ',%')
      AND (@Sifra_Kup_Od IS NULL OR s.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR s.Sifra_Kup <= @Sifra_Kup_Do)
      AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr)
      AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
      AND (@GrKup IS NULL OR s.Sifra_Kup IN (SELECT Sifra_Kup FROM SGrKupObj WHERE Sif_GrKup = @GrKup))
      AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = CAST(@Sifra_Obj AS INT))
      AND (@Sifra_Pat IS NULL OR instr(',' || replace(replace(@Sifra_Pat, '''', ''), ' ', '') || ',',
           ',' || CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS INT) || ',') > 0))
SELECT V.Sifra_Art, k.ImeArt AS ImeArt, k.EdMera AS EdMera, COUNT(DISTINCT V.Dok) AS BrVlezovi, SUM(V.Kolic) AS Kolic,
       ROUND(CASE WHEN SUM(V.Kolic) = 0 THEN 0 ELSE SUM(V.Vred) / SUM(V.Kolic) END, 4) AS NabCena,
       ROUND(SUM(V.Vred), 2) AS Vrednost
FROM V
LEFT JOIN KatArt k ON k.Sifra_Art = V.Sifra_Art
GROUP BY V.Sifra_Art
ORDER BY CASE @Podred WHEN 'S' THEN V.Sifra_Art WHEN 'A' THEN k.ImeArt END,
         CASE @Podred WHEN '1' THEN -COUNT(DISTINCT V.Dok) WHEN '2' THEN -SUM(V.Kolic) ELSE -SUM(V.Vred) END
LIMIT COALESCE(@Kolku, -1);
