-- Stand-in for SQL Server: procedure sp_ProdZalPoMeseciNedeli, sales, receipts and stock by
-- month and week (a-mes_sold, IzvKomerc.ProdImpZalNedMes): one row per article and week (Monday
-- to Sunday, Nedela its number in the year, Monday first, Mesec its Monday's month) of @Datum_Od to
-- @Datum_Do with items of the article in the unit @Sifra_OE or the units of @KoiOE: Prodazba what
-- went out (Stavr 'I'), Uvoz what came in ('V'), Zaliha the stock at the week's end, in the
-- measure @PrikaziSto (K quantity, P cartons (imakomerc), L litres (Volumen), otherwise weight
-- (tezina)). Filters: articles, buyers, group, subgroup, location, brand, hierarchy start,
-- supplier (@Kto), document types, Drugo1..7.
SELECT a.Sifra_Art, a.imeart AS ImeArt, x.Mesec, x.Nedela, x.Od_Datum, x.Do_Datum,
       SUM(CASE WHEN x.VlIzl = 'I' THEN x.Kolic ELSE 0 END) * x.Mera AS Prodazba,
       SUM(CASE WHEN x.VlIzl = 'V' THEN x.Kolic ELSE 0 END) * x.Mera AS Uvoz,
       (SELECT COALESCE(SUM(CASE WHEN z.VlIzl = 'V' THEN z.Kolic ELSE -z.Kolic END), 0) FROM Stavr z
         WHERE z.Sifra_Art = a.Sifra_Art AND date(z.Datum_Dok) <= x.Do_Datum
           AND (@Sifra_OE IS NULL OR z.Sifra_OE = @Sifra_OE)
           AND (@KoiOE IS NULL OR instr(',' || replace(replace(@KoiOE, ' ', ''), '''', '') || ',', ',' || z.Sifra_OE || ',') > 0)) * x.Mera AS Zaliha
FROM (
  SELECT s.Sifra_Art, s.VlIzl, s.Kolic, CAST(strftime('%m', date(s.Datum_Dok, '-' || ((CAST(strftime('%w', s.Datum_Dok) AS INT) + 6) % 7) || ' days')) AS INT) AS Mesec,
         CAST(strftime('%W', s.Datum_Dok) AS INT) AS Nedela,
         date(s.Datum_Dok, '-' || ((CAST(strftime('%w', s.Datum_Dok) AS INT) + 6) % 7) || ' days') AS Od_Datum,
         date(s.Datum_Dok, '-' || ((CAST(strftime('%w', s.Datum_Dok) AS INT) + 6) % 7) || ' days', '+6 days') AS Do_Datum,
         CASE @PrikaziSto WHEN 'K' THEN 1 WHEN 'P' THEN 1.0 / NULLIF(t.imakomerc, 0) WHEN 'L' THEN t.Volumen ELSE t.tezina END AS Mera
  FROM Stavr s JOIN KatArt t ON t.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = t.Sifra_Podg
  WHERE date(s.Datum_Dok) >= date(@Datum_Od) AND date(s.Datum_Dok) <= date(@Datum_Do)
    AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
    AND (@KoiOE IS NULL OR instr(',' || replace(replace(@KoiOE, ' ', ''), '''', '') || ',', ',' || s.Sifra_OE || ',') > 0)
    AND (@TipDokProd IS NULL OR s.VlIzl = 'V' OR instr(',' || replace(@TipDokProd, ' ', '') || ',', ',' || s.Sifra_Dok || ',') > 0)
    AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
    AND (@Sifra_Kup_Od IS NULL OR s.VlIzl = 'V' OR s.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR s.VlIzl = 'V' OR s.Sifra_Kup <= @Sifra_Kup_Do)
    AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR t.Sifra_Podg = @Sifra_Podg)
    AND (@Lokacija IS NULL OR t.lokacija = @Lokacija) AND (@Sifra_Brand IS NULL OR t.sifra_drg = @Sifra_Brand)
    AND (@Sif_KHierLike IS NULL OR t.Sifra_KHier LIKE @Sif_KHierLike || '%') AND (@Kto IS NULL OR t.kto = @Kto)
    AND (@Drugo1 IS NULL OR t.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR t.Drugo2 = @Drugo2)
    AND (@Drugo3 IS NULL OR t.Drugo3 = @Drugo3) AND (@Drugo4 IS NULL OR t.Drugo4 = @Drugo4)
    AND (@Drugo5 IS NULL OR t.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR t.Drugo6 = @Drugo6)
    AND (@Drugo7 IS NULL OR t.Drugo7 = @Drugo7)
) x JOIN KatArt a ON a.Sifra_Art = x.Sifra_Art
GROUP BY a.Sifra_Art, x.Od_Datum
ORDER BY a.Sifra_Art, x.Od_Datum;
