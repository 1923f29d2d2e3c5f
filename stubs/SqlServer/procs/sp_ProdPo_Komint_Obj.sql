-- Stand-in for SQL Server: procedure sp_ProdPo_Komint_Obj (IzvKomerc.CallSheet, a-man_CallSheet): the
-- call sheet of a client (and its object), from the stored outgoing material documents (AnalStavr)
-- with the screen's filters (unit or units, dates, articles, supplier @Kto (KatArt.Kto), group,
-- subgroup, the article's brand, location and divisions @ADrugo1..5, the client's divisions
-- @Pod1..5, towns, regions, types @TipKup and @Sifra_Tip, salesman: with @KomercKako T the client's
-- own, otherwise the document's; @SoDanok: both values are returned, each in its column). Output: the
-- client's salesman (its own, else the one of its last invoice) and its address; then one row an
-- article the client bought, with quantity, value without and with tax and the last date bought.
SELECT (SELECT p.ImePat FROM Patnici p WHERE p.Sifra_Pat = COALESCE(k.Sifra_Pat,
           (SELECT a.Sifra_Pat FROM AnalStavr a WHERE a.Sifra_Kup = k.Sifra_Kup AND a.VlIzl = 'I' AND a.Sifra_Pat IS NOT NULL ORDER BY a.Datum_Dok DESC LIMIT 1))) AS Patnik,
       TRIM(IFNULL(k.Adresa, '') || ' ' || IFNULL(k.SMesto, '')) AS AdresaKup
FROM Komint k WHERE k.Sifra_Kup = rtrim(@Sifra_Kup);
SELECT a.Sifra_Art, MIN(a.ImeArt) AS ImeArt, MIN(a.EdMera) AS EdMera, SUM(a.Kolic) AS Kolic, SUM(a.Iznos) AS Iznos,
       ROUND(SUM(a.Iznos + a.Danok), 2) AS IznosSoDanok, MAX(date(a.Datum_Dok)) AS PoslDatum
FROM AnalStavr a
LEFT JOIN KatArt ka ON ka.Sifra_Art = a.Sifra_Art LEFT JOIN Komint km ON km.Sifra_Kup = a.Sifra_Kup
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND a.Sifra_Za = '1' AND a.Sifra_Kup = rtrim(@Sifra_Kup)
  AND (@Sifra_Obj IS NULL OR a.Sifra_Obj = @Sifra_Obj)
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || @Koi_OE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR a.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR a.Datum_Dok < date(@Datum_Do, '+1 day'))
  AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR a.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN km.Sifra_Pat ELSE a.Sifra_Pat END AS INT) = CAST(@Sifra_Pat AS INT))
  AND (@Kto IS NULL OR ka.Kto = @Kto)
  AND (@Sifra_Brand IS NULL OR CAST(ka.Sifra_drg AS INT) = CAST(@Sifra_Brand AS INT)) AND (@Lokacija IS NULL OR ka.lokacija = @Lokacija)
  AND (@ADrugo1 IS NULL OR CAST(ka.Drugo1 AS INT) = CAST(@ADrugo1 AS INT)) AND (@ADrugo2 IS NULL OR CAST(ka.Drugo2 AS INT) = CAST(@ADrugo2 AS INT))
  AND (@ADrugo3 IS NULL OR CAST(ka.Drugo3 AS INT) = CAST(@ADrugo3 AS INT)) AND (@ADrugo4 IS NULL OR CAST(ka.Drugo4 AS INT) = CAST(@ADrugo4 AS INT))
  AND (@ADrugo5 IS NULL OR CAST(ka.Drugo5 AS INT) = CAST(@ADrugo5 AS INT))
  AND (@Pod1 IS NULL OR CAST(km.Kdrugo1 AS INT) = CAST(@Pod1 AS INT)) AND (@Pod2 IS NULL OR CAST(km.Kdrugo2 AS INT) = CAST(@Pod2 AS INT))
  AND (@Pod3 IS NULL OR CAST(km.Kdrugo3 AS INT) = CAST(@Pod3 AS INT)) AND (@Pod4 IS NULL OR CAST(km.Kdrugo4 AS INT) = CAST(@Pod4 AS INT))
  AND (@Pod5 IS NULL OR CAST(km.Kdrugo5 AS INT) = CAST(@Pod5 AS INT))
  AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || km.Sifra_Grad || ',') > 0)
  AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || km.Sifra_reg || ',') > 0)
  AND (@TipKup IS NULL OR instr(',' || replace(replace(@TipKup, '''', ''), ' ', '') || ',', ',' || km.TipKup || ',') > 0)
  AND (@Sifra_Tip IS NULL OR CAST(km.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT))
  AND (@TipDokProd IS NULL OR ',' || @TipDokProd || ',' LIKE '%,' || a.Sifra_Dok || ',%')
GROUP BY a.Sifra_Art
ORDER BY a.Sifra_Art;
