-- Stand-in for SQL Server: procedure sp_Dob_TopLista (IzvKomerc.TopListi, a-toplistakup with "Nabavki":
-- the top list of purchases by supplier): the clients whose documents brought goods in (items VlIzl V
-- with a client, of the purchase types @TipDokNab if given) in the period, with how many documents,
-- the quantity and the value (price less discount), filtered by unit (@Sifra_OE or the list @KoiOE),
-- articles, clients (@Kto or the range @Sifra_Kup_Od..Do), subgroup and group; @Kolku keeps the first
-- ones in the order @Podred: S code, A name, 1 documents, 2 quantity, anything else value.
WITH V AS (
    SELECT s.Sifra_Kup, COALESCE(s.DokrID, s.DokID) AS Dok, s.Kolic,
           s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) AS Vred
    FROM Stavr s
    LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
    LEFT JOIN Podgrupi g ON g.Sifra_Podg = k.Sifra_Podg
    WHERE s.VlIzl = 'V' AND s.Sifra_Kup IS NOT NULL
      AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
      AND (COALESCE(@KoiOE, '') = '' OR ',' || REPLACE(@KoiOE, '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
      AND (COALESCE(@TipDokNab, '') = '' OR ',' || REPLACE(@TipDokNab, '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
      AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (COALESCE(@Kto, '') = '' OR ',' || REPLACE(@Kto, '''', '') || ',' LIKE '%,' || s.Sifra_Kup || ',%')
      AND (@Sifra_Kup_Od IS NULL OR s.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR s.Sifra_Kup <= @Sifra_Kup_Do)
      AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr))
SELECT V.Sifra_Kup, m.ImeKup, m.Adresa, m.SMesto, COUNT(DISTINCT V.Dok) AS BrVlezovi, SUM(V.Kolic) AS Kolic,
       ROUND(SUM(V.Vred), 2) AS Vrednost
FROM V
JOIN Komint m ON m.Sifra_Kup = V.Sifra_Kup
GROUP BY V.Sifra_Kup
ORDER BY CASE @Podred WHEN 'S' THEN V.Sifra_Kup WHEN 'A' THEN m.ImeKup END,
         CASE @Podred WHEN '1' THEN -COUNT(DISTINCT V.Dok) WHEN '2' THEN -SUM(V.Kolic) ELSE -SUM(V.Vred) END
LIMIT COALESCE(@Kolku, -1);
