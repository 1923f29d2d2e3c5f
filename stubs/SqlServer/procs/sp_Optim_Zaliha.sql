-- Stand-in for SQL Server: procedure sp_Optim_Zaliha (IzvKomerc.TopZaliha, a-toplistaopt): the
-- optimal stock by article: what went out of the units (document items VlIzl I, of document type
-- @TipDokProd if given) from @Datum_Od to @Datum_Do, its daily average over the period, the stock
-- (at @Datum_Do when @ZalihaNaDat is 'D', otherwise now), the stock for @Denovi days of sales and
-- what to order to reach it; filtered by unit, articles, group, subgroup, supplier (@Kto) and brand;
-- articles without sales only when @PrikArtBezProd is 'D'; in the order @Podred (S code, A name,
-- otherwise the quantity to order), the first @Kolku.
WITH Art AS (
    SELECT k.Sifra_Art, k.ImeArt, k.EdMera,
           COALESCE(SUM(CASE WHEN s.VlIzl = 'I' AND date(s.Datum_Dok) >= date(@Datum_Od) AND date(s.Datum_Dok) <= date(@Datum_Do)
                             AND (@TipDokProd IS NULL OR s.Sifra_Dok = @TipDokProd) THEN s.Kolic END), 0) AS Prodadeno,
           COALESCE(SUM(CASE WHEN @ZalihaNaDat = 'D' AND date(s.Datum_Dok) > date(@Datum_Do) THEN 0
                             WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END), 0) AS Zaliha,
           julianday(date(@Datum_Do)) - julianday(date(@Datum_Od)) + 1 AS Denovi
    FROM KatArt k
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
    LEFT JOIN Stavr s ON s.Sifra_Art = k.Sifra_Art AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
    WHERE (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
      AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
    GROUP BY k.Sifra_Art
)
SELECT Sifra_Art, ImeArt, EdMera, Prodadeno, ROUND(Prodadeno / Denovi, 3) AS ProsekDneven, Zaliha,
       ROUND(Prodadeno / Denovi * COALESCE(@Denovi, 0), 2) AS OptZaliha,
       MAX(ROUND(Prodadeno / Denovi * COALESCE(@Denovi, 0) - Zaliha, 2), 0) AS ZaNaracka
FROM Art
WHERE Prodadeno <> 0 OR @PrikArtBezProd = 'D'
ORDER BY CASE @Podred WHEN 'S' THEN Sifra_Art WHEN 'A' THEN ImeArt END, ZaNaracka DESC, Sifra_Art
LIMIT COALESCE(@Kolku, -1);
