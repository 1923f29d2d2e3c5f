-- Stand-in for SQL Server: procedure sp_ProdPoMesArtHier, sales to trade by month and article
-- hierarchy (IzvKomerc.SalesToTrade a-SalesToTrade, IzvKomerc.SalesToTradeChannel a-sttc). One
-- row per buyer's trade channel (Sifra_Vpj / Ime_Vpj, the buyer's Sifra_VPJ) and article sold
-- (Stavr 'I') in the unit @Sifra_OE or the units of @KoiOE from 1 January of the year before
-- @Datum_Do to @Datum_Do, with the article's hierarchy (Sifra_KHier, its parent Sifra_KHier2 and
-- grandparent Sifra_KHier3 in KatHier, names and alternative names), A1..A12 the months of the
-- year before and B1..B12 the months of @Datum_Do's year, in the measure @PrikaziSto (K
-- quantity, V value, P cartons (imakomerc), L litres (Volumen), otherwise weight (tezina));
-- Zaliha the stock on @Datum_Do in that measure in the units @ZalihaOdOE (else the sales units),
-- ZalihaNadz the same in @ZalOdOENadzor (0 without), Zalihakol the stock's quantity. Filters:
-- articles, buyers, group, subgroup, location, buyer type, regions, cities, brand, salesman,
-- hierarchy start (@Sif_KHierLike), supplier (@Kto), document types, Drugo1..7.
SELECT x.Sifra_Vpj, COALESCE(v.Ime_VPJ, '') AS Ime_Vpj,
       COALESCE(h3.Sifra_KHier, '') AS Sifra_KHier3, COALESCE(h3.Ime_KHier, '') AS Ime_KHier3, COALESCE(h3.Alt_ImeKHier, h3.Ime_KHier, '') AS Alt_ImeKHier3,
       COALESCE(h2.Sifra_KHier, '') AS Sifra_KHier2, COALESCE(h2.Ime_KHier, '') AS Ime_KHier2, COALESCE(h2.Alt_ImeKHier, h2.Ime_KHier, '') AS Alt_ImeKHier2,
       COALESCE(h.Sifra_KHier, '') AS Sifra_KHier, COALESCE(h.Ime_KHier, '') AS Ime_KHier, COALESCE(h.Alt_ImeKHier, h.Ime_KHier, '') AS Alt_ImeKHier,
       a.Sifra_Art, a.imeart AS ImeArt, COALESCE(a.alt_ime, a.imeart) AS Alt_Ime, a.tezina AS Tezina,
       a.imakomerc AS ImaKomerc, a.ImaPaleta AS ImaPaleta,
       SUM(CASE WHEN x.God = 1 AND x.Mes = 1 THEN x.Mera ELSE 0 END) AS A1, SUM(CASE WHEN x.God = 1 AND x.Mes = 2 THEN x.Mera ELSE 0 END) AS A2,
       SUM(CASE WHEN x.God = 1 AND x.Mes = 3 THEN x.Mera ELSE 0 END) AS A3, SUM(CASE WHEN x.God = 1 AND x.Mes = 4 THEN x.Mera ELSE 0 END) AS A4,
       SUM(CASE WHEN x.God = 1 AND x.Mes = 5 THEN x.Mera ELSE 0 END) AS A5, SUM(CASE WHEN x.God = 1 AND x.Mes = 6 THEN x.Mera ELSE 0 END) AS A6,
       SUM(CASE WHEN x.God = 1 AND x.Mes = 7 THEN x.Mera ELSE 0 END) AS A7, SUM(CASE WHEN x.God = 1 AND x.Mes = 8 THEN x.Mera ELSE 0 END) AS A8,
       SUM(CASE WHEN x.God = 1 AND x.Mes = 9 THEN x.Mera ELSE 0 END) AS A9, SUM(CASE WHEN x.God = 1 AND x.Mes = 10 THEN x.Mera ELSE 0 END) AS A10,
       SUM(CASE WHEN x.God = 1 AND x.Mes = 11 THEN x.Mera ELSE 0 END) AS A11, SUM(CASE WHEN x.God = 1 AND x.Mes = 12 THEN x.Mera ELSE 0 END) AS A12,
       SUM(CASE WHEN x.God = 2 AND x.Mes = 1 THEN x.Mera ELSE 0 END) AS B1, SUM(CASE WHEN x.God = 2 AND x.Mes = 2 THEN x.Mera ELSE 0 END) AS B2,
       SUM(CASE WHEN x.God = 2 AND x.Mes = 3 THEN x.Mera ELSE 0 END) AS B3, SUM(CASE WHEN x.God = 2 AND x.Mes = 4 THEN x.Mera ELSE 0 END) AS B4,
       SUM(CASE WHEN x.God = 2 AND x.Mes = 5 THEN x.Mera ELSE 0 END) AS B5, SUM(CASE WHEN x.God = 2 AND x.Mes = 6 THEN x.Mera ELSE 0 END) AS B6,
       SUM(CASE WHEN x.God = 2 AND x.Mes = 7 THEN x.Mera ELSE 0 END) AS B7, SUM(CASE WHEN x.God = 2 AND x.Mes = 8 THEN x.Mera ELSE 0 END) AS B8,
       SUM(CASE WHEN x.God = 2 AND x.Mes = 9 THEN x.Mera ELSE 0 END) AS B9, SUM(CASE WHEN x.God = 2 AND x.Mes = 10 THEN x.Mera ELSE 0 END) AS B10,
       SUM(CASE WHEN x.God = 2 AND x.Mes = 11 THEN x.Mera ELSE 0 END) AS B11, SUM(CASE WHEN x.God = 2 AND x.Mes = 12 THEN x.Mera ELSE 0 END) AS B12,
       (SELECT COALESCE(SUM(CASE WHEN z.VlIzl = 'V' THEN z.Kolic ELSE -z.Kolic END), 0) FROM Stavr z
         WHERE z.Sifra_Art = a.Sifra_Art AND z.Datum_Dok < date(@Datum_Do, '+1 day')
           AND (CASE WHEN @ZalihaOdOE IS NOT NULL THEN instr(',' || replace(@ZalihaOdOE, ' ', '') || ',', ',' || z.Sifra_OE || ',') > 0
                     WHEN @Sifra_OE IS NOT NULL THEN z.Sifra_OE = @Sifra_OE
                     ELSE instr(',' || replace(COALESCE(@KoiOE, z.Sifra_OE), ' ', '') || ',', ',' || z.Sifra_OE || ',') > 0 END))
         * CASE @PrikaziSto WHEN 'K' THEN 1 WHEN 'V' THEN a.Nabavna WHEN 'P' THEN 1.0 / NULLIF(a.imakomerc, 0) WHEN 'L' THEN a.Volumen ELSE a.tezina END AS Zaliha,
       (SELECT COALESCE(SUM(CASE WHEN z.VlIzl = 'V' THEN z.Kolic ELSE -z.Kolic END), 0) FROM Stavr z
         WHERE z.Sifra_Art = a.Sifra_Art AND z.Datum_Dok < date(@Datum_Do, '+1 day')
           AND instr(',' || replace(COALESCE(@ZalOdOENadzor, ''), ' ', '') || ',', ',' || z.Sifra_OE || ',') > 0)
         * CASE @PrikaziSto WHEN 'K' THEN 1 WHEN 'V' THEN a.Nabavna WHEN 'P' THEN 1.0 / NULLIF(a.imakomerc, 0) WHEN 'L' THEN a.Volumen ELSE a.tezina END AS ZalihaNadz,
       (SELECT COALESCE(SUM(CASE WHEN z.VlIzl = 'V' THEN z.Kolic ELSE -z.Kolic END), 0) FROM Stavr z
         WHERE z.Sifra_Art = a.Sifra_Art AND z.Datum_Dok < date(@Datum_Do, '+1 day')
           AND (CASE WHEN @ZalihaOdOE IS NOT NULL THEN instr(',' || replace(@ZalihaOdOE, ' ', '') || ',', ',' || z.Sifra_OE || ',') > 0
                     WHEN @Sifra_OE IS NOT NULL THEN z.Sifra_OE = @Sifra_OE
                     ELSE instr(',' || replace(COALESCE(@KoiOE, z.Sifra_OE), ' ', '') || ',', ',' || z.Sifra_OE || ',') > 0 END)) AS Zalihakol
FROM (
  SELECT COALESCE(k.Sifra_VPJ, '') AS Sifra_Vpj, s.Sifra_Art,
         CASE WHEN strftime('%Y', s.Datum_Dok) = strftime('%Y', @Datum_Do) THEN 2 ELSE 1 END AS God,
         CAST(strftime('%m', s.Datum_Dok) AS INT) AS Mes,
         s.Kolic * CASE @PrikaziSto WHEN 'K' THEN 1 WHEN 'V' THEN s.Cena
                   WHEN 'P' THEN 1.0 / NULLIF(t.imakomerc, 0) WHEN 'L' THEN t.Volumen ELSE t.tezina END AS Mera
  FROM Stavr s JOIN KatArt t ON t.Sifra_Art = s.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = t.Sifra_Podg
  WHERE s.VlIzl = 'I'
    AND s.Datum_Dok >= strftime('%Y-01-01', @Datum_Do, '-1 year') AND s.Datum_Dok < date(@Datum_Do, '+1 day')
    AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
    AND (@KoiOE IS NULL OR instr(',' || replace(replace(@KoiOE, ' ', ''), '''', '') || ',', ',' || s.Sifra_OE || ',') > 0)
    AND (@TipDokProd IS NULL OR instr(',' || replace(@TipDokProd, ' ', '') || ',', ',' || s.Sifra_Dok || ',') > 0)
    AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
    AND (@Sifra_Kup_Od IS NULL OR s.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR s.Sifra_Kup <= @Sifra_Kup_Do)
    AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR t.Sifra_Podg = @Sifra_Podg)
    AND (@Lokacija IS NULL OR t.lokacija = @Lokacija) AND (@Tipkup IS NULL OR k.TipKup = @Tipkup)
    AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, ' ', ''), '''', '') || ',', ',' || k.Sifra_reg || ',') > 0)
    AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, ' ', ''), '''', '') || ',', ',' || k.Sifra_Grad || ',') > 0)
    AND (@Sifra_Pat IS NULL OR k.Sifra_Pat = @Sifra_Pat) AND (@Sifra_Brand IS NULL OR t.sifra_drg = @Sifra_Brand)
    AND (@Sif_KHierLike IS NULL OR t.Sifra_KHier LIKE @Sif_KHierLike || '%') AND (@Kto IS NULL OR t.kto = @Kto)
    AND (@Drugo1 IS NULL OR t.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR t.Drugo2 = @Drugo2)
    AND (@Drugo3 IS NULL OR t.Drugo3 = @Drugo3) AND (@Drugo4 IS NULL OR t.Drugo4 = @Drugo4)
    AND (@Drugo5 IS NULL OR t.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR t.Drugo6 = @Drugo6)
    AND (@Drugo7 IS NULL OR t.Drugo7 = @Drugo7)
) x
JOIN KatArt a ON a.Sifra_Art = x.Sifra_Art
LEFT JOIN KatHier h ON h.Sifra_KHier = a.Sifra_KHier
LEFT JOIN KatHier h2 ON h2.Sifra_KHier = h.Sifra_KHier_Hier
LEFT JOIN KatHier h3 ON h3.Sifra_KHier = h2.Sifra_KHier_Hier
LEFT JOIN VidProdObj v ON v.Sifra_VPJ = x.Sifra_Vpj
GROUP BY x.Sifra_Vpj, a.Sifra_Art
ORDER BY x.Sifra_Vpj, Sifra_KHier3, Sifra_KHier2, Sifra_KHier, CASE WHEN @Podred = 'A' THEN a.imeart ELSE a.Sifra_Art END;
