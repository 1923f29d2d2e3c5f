-- Stand-in for SQL Server: procedure sp_ProdPo_Komint (IzvKomerc.SalesToTrade with KojIzv "TCR",
-- a-man_TopCustRep): the top customers, from the stored outgoing material documents (AnalStavr)
-- with the screen's filters (unit or units, dates, articles, buyer @Kto, group, subgroup, the
-- article's brand, location and divisions @ADrugo1..7, the buyer's divisions @Pod1..7, towns, regions,
-- types @TipKup and @Sifra_Tip, salesman: with @KomercKako T the buyer's own, otherwise the
-- document's); one row a buyer with its quantity and value without and with tax, largest first.
-- Named only: @SoDanok (both values are returned, each in its column).
SELECT a.Sifra_Kup, MIN(a.ImeKup) AS ImeKup, SUM(a.Kolic) AS Kolic, SUM(a.Iznos) AS Iznos, ROUND(SUM(a.Iznos + a.Danok), 2) AS IznosSoDanok
FROM AnalStavr a
LEFT JOIN KatArt ka ON ka.Sifra_Art = a.Sifra_Art LEFT JOIN Komint km ON km.Sifra_Kup = a.Sifra_Kup
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND a.Sifra_Za = '1'
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || @Koi_OE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR a.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR a.Datum_Dok < date(@Datum_Do, '+1 day'))
  AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Kto IS NULL OR a.Sifra_Kup = @Kto) AND (@Sifra_Gr IS NULL OR a.Sifra_Gr = @Sifra_Gr)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN km.Sifra_Pat ELSE a.Sifra_Pat END AS INT) = CAST(@Sifra_Pat AS INT))
  AND (@Sifra_Brand IS NULL OR CAST(ka.Sifra_drg AS INT) = CAST(@Sifra_Brand AS INT)) AND (@Lokacija IS NULL OR ka.lokacija = @Lokacija)
  AND (@ADrugo1 IS NULL OR CAST(ka.Drugo1 AS INT) = CAST(@ADrugo1 AS INT)) AND (@ADrugo2 IS NULL OR CAST(ka.Drugo2 AS INT) = CAST(@ADrugo2 AS INT))
  AND (@ADrugo3 IS NULL OR CAST(ka.Drugo3 AS INT) = CAST(@ADrugo3 AS INT)) AND (@ADrugo4 IS NULL OR CAST(ka.Drugo4 AS INT) = CAST(@ADrugo4 AS INT))
  AND (@ADrugo5 IS NULL OR CAST(ka.Drugo5 AS INT) = CAST(@ADrugo5 AS INT))
  AND (@ADrugo6 IS NULL OR CAST(ka.Drugo6 AS INT) = CAST(@ADrugo6 AS INT)) AND (@ADrugo7 IS NULL OR CAST(ka.Drugo7 AS INT) = CAST(@ADrugo7 AS INT))
  AND (@Pod1 IS NULL OR CAST(km.Kdrugo1 AS INT) = CAST(@Pod1 AS INT)) AND (@Pod2 IS NULL OR CAST(km.Kdrugo2 AS INT) = CAST(@Pod2 AS INT))
  AND (@Pod3 IS NULL OR CAST(km.Kdrugo3 AS INT) = CAST(@Pod3 AS INT)) AND (@Pod4 IS NULL OR CAST(km.Kdrugo4 AS INT) = CAST(@Pod4 AS INT))
  AND (@Pod5 IS NULL OR CAST(km.Kdrugo5 AS INT) = CAST(@Pod5 AS INT))
  AND (@Pod6 IS NULL OR CAST(km.Kdrugo6 AS INT) = CAST(@Pod6 AS INT)) AND (@Pod7 IS NULL OR CAST(km.Kdrugo7 AS INT) = CAST(@Pod7 AS INT))
  AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || km.Sifra_Grad || ',') > 0)
  AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || km.Sifra_reg || ',') > 0)
  AND (@TipKup IS NULL OR instr(',' || replace(replace(@TipKup, '''', ''), ' ', '') || ',', ',' || km.TipKup || ',') > 0)
  AND (@Sifra_Tip IS NULL OR CAST(km.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT))
  AND (@TipDokProd IS NULL OR ',' || @TipDokProd || ',' LIKE '%,' || a.Sifra_Dok || ',%')
GROUP BY a.Sifra_Kup
ORDER BY SUM(a.Iznos) DESC, a.Sifra_Kup;
