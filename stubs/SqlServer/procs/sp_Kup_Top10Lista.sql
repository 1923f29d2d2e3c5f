-- Stand-in for SQL Server: procedure sp_Kup_Top10Lista (IzvKomerc.TopListi, a-toplistakup with
-- "Top 10": the best buyers of each group and subgroup of articles): per group and subgroup of the
-- articles that went out of the units (document items VlIzl I with a client, of the sales types
-- @TipDokProd if given) in the period, the buyers with the quantity and value (price less discount)
-- and their place in the subgroup by value, the first @Kolku (10 without it) of each; filtered by unit
-- (@Sifra_OE or the list @KoiOE), articles, clients (@Kto or the range @Sifra_Kup_Od..Do), subgroup and
-- group. The report groups the rows by group or by subgroup.
WITH P AS (
    SELECT g.Sifra_Gr, k.Sifra_Podg, s.Sifra_Kup, SUM(s.Kolic) AS Kolic,
           SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)) AS Vred
    FROM Stavr s
    JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
    LEFT JOIN Podgrupi g ON g.Sifra_Podg = k.Sifra_Podg
    WHERE s.VlIzl = 'I' AND s.Sifra_Kup IS NOT NULL
      AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
      AND (COALESCE(@KoiOE, '') = '' OR ',' || REPLACE(@KoiOE, '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
      AND (COALESCE(@TipDokProd, '') = '' OR ',' || REPLACE(@TipDokProd, '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
      AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (COALESCE(@Kto, '') = '' OR ',' || REPLACE(@Kto, '''', '') || ',' LIKE '%,' || s.Sifra_Kup || ',%')
      AND (@Sifra_Kup_Od IS NULL OR s.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR s.Sifra_Kup <= @Sifra_Kup_Do)
      AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr)
    GROUP BY g.Sifra_Gr, k.Sifra_Podg, s.Sifra_Kup),
R AS (SELECT P.*, ROW_NUMBER() OVER (PARTITION BY P.Sifra_Podg ORDER BY P.Vred DESC, P.Sifra_Kup) AS Mesto FROM P)
SELECT R.Sifra_Gr, gr.Ime_Gr, R.Sifra_Podg, pg.Ime_Podg, R.Mesto, R.Sifra_Kup, m.ImeKup, m.SMesto,
       R.Kolic, ROUND(R.Vred, 2) AS Vrednost
FROM R
LEFT JOIN Grupi gr ON gr.Sifra_Gr = R.Sifra_Gr
LEFT JOIN Podgrupi pg ON pg.Sifra_Podg = R.Sifra_Podg
LEFT JOIN Komint m ON m.Sifra_Kup = R.Sifra_Kup
WHERE R.Mesto <= COALESCE(NULLIF(@Kolku, 0), 10)
ORDER BY R.Sifra_Gr, R.Sifra_Podg, R.Mesto;
