-- Stand-in for SQL Server: procedure sp_Optim_Zaliha (IzvKomerc.TopZaliha, a-toplistaopt): the
-- optimal stock by article: what went out of the units (document items VlIzl I, of document type
-- @TipDokProd if given) from @Datum_Od to @Datum_Do, its daily average over the period, the stock
-- (at @Datum_Do when @ZalihaNaDat is 'D', otherwise now), the stock for @Denovi days of sales and
-- what to order to reach it; filtered by unit, articles, group, subgroup, supplier (@Kto) and brand;
-- articles without sales only when @PrikArtBezProd is 'D'; in the order @Podred (S code, A name,
-- otherwise the quantity to order), the first @Kolku. The units are @Sifra_OE or the list @KoiOE;
-- the articles also by marks @Drugo1..5, location and, with @Aktiven 'D', only the active ones; the
-- sales only to the clients of the range @Sifra_Kup_Od..Do, type @Sifra_Tip, type letters @Tipkup,
-- divisions @Pod1..5 (Komint.Kdrugo1..5), cities @Koi_Gradovi and regions @Koi_Regioni.
-- @PrikArtBezProd comes as 'Z' from the screen. @PoKojDatum (which date counts) has only the
-- document's date to pick here, @Komint_Kobj (by client or by object) changes no article's sum, and
-- the stand-in's articles carry no warehouse status (@Sifra_KatStatus).
WITH Art AS (
    SELECT k.Sifra_Art, k.ImeArt, k.EdMera,
           COALESCE(SUM(CASE WHEN s.VlIzl = 'I' AND date(s.Datum_Dok) >= date(@Datum_Od) AND date(s.Datum_Dok) <= date(@Datum_Do)
                             AND (@TipDokProd IS NULL OR s.Sifra_Dok = @TipDokProd)
                             AND (@Sifra_Kup_Od IS NULL OR s.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR s.Sifra_Kup <= @Sifra_Kup_Do)
                             AND (@Sifra_Tip IS NULL OR m.Sifra_Tip = @Sifra_Tip) AND (@Tipkup IS NULL OR instr(@Tipkup, m.TipKup) > 0)
                             AND (@Pod1 IS NULL OR m.Kdrugo1 = @Pod1) AND (@Pod2 IS NULL OR m.Kdrugo2 = @Pod2) AND (@Pod3 IS NULL OR m.Kdrugo3 = @Pod3)
                             AND (@Pod4 IS NULL OR m.Kdrugo4 = @Pod4) AND (@Pod5 IS NULL OR m.Kdrugo5 = @Pod5)
                             AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
                             AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
                             THEN s.Kolic END), 0) AS Prodadeno,
           COALESCE(SUM(CASE WHEN @ZalihaNaDat = 'D' AND date(s.Datum_Dok) > date(@Datum_Do) THEN 0
                             WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END), 0) AS Zaliha,
           julianday(date(@Datum_Do)) - julianday(date(@Datum_Od)) + 1 AS Denovi
    FROM KatArt k
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
    LEFT JOIN Stavr s ON s.Sifra_Art = k.Sifra_Art AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
        AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
    LEFT JOIN Komint m ON m.Sifra_Kup = s.Sifra_Kup
    WHERE (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
      AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
      AND (@Drugo1 IS NULL OR k.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR k.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR k.Drugo3 = @Drugo3)
      AND (@Drugo4 IS NULL OR k.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR k.Drugo5 = @Drugo5)
      AND (@Lokacija IS NULL OR k.Lokacija = @Lokacija) AND (IFNULL(@Aktiven, 'N') <> 'D' OR IFNULL(k.Aktiven, 'D') = 'D')
    GROUP BY k.Sifra_Art
)
SELECT Sifra_Art, ImeArt, EdMera, Prodadeno, ROUND(Prodadeno / Denovi, 3) AS ProsekDneven, Zaliha,
       ROUND(Prodadeno / Denovi * COALESCE(@Denovi, 0), 2) AS OptZaliha,
       MAX(ROUND(Prodadeno / Denovi * COALESCE(@Denovi, 0) - Zaliha, 2), 0) AS ZaNaracka
FROM Art
WHERE Prodadeno <> 0 OR @PrikArtBezProd IN ('D', 'Z')
ORDER BY CASE @Podred WHEN 'S' THEN Sifra_Art WHEN 'A' THEN ImeArt END, ZaNaracka DESC, Sifra_Art
LIMIT COALESCE(@Kolku, -1);
