-- Stand-in for SQL Server: procedure sp_SpisokNaFakturi (IzvMater.ProdPeriodPP, a-spis_fakt): the list of
-- the stored outgoing invoices to buyers in a period (AnalStavr) with the screen's filters (unit or
-- units, dates, document types, buyer, salesman, journal type and number, group, subgroup); one row
-- an invoice with its value without tax, tax and with tax, or with @PoArtikli 'D' one row an
-- invoice's article. The buyer's divisions @KPod1..7 (Komint.Kdrugo1..7), towns @Koi_Gradovi,
-- regions @Koi_Regioni, kind @Sifra_Tip, type @TipKup and level @Sifra_Nivo; the article's divisions
-- @APod1..7 (KatArt.Drugo1..7); @KomercKako T takes the buyer's present salesman for @Sifra_Pat;
-- @PrikPrenosnici D also lists the transfers to other units (Sifra_Za 3).
SELECT a.Sifra_OE, a.Sifra_Dok, a.Broj_Dok, a.Datum_Dok, a.Sifra_Kup, MIN(a.ImeKup) AS ImeKup,
       CASE WHEN @PoArtikli = 'D' THEN a.Sifra_Art END AS Sifra_Art, CASE WHEN @PoArtikli = 'D' THEN MIN(a.ImeArt) END AS ImeArt,
       SUM(a.Kolic) AS Kolic, SUM(a.Iznos) AS Iznos, SUM(a.Danok) AS Danok, ROUND(SUM(a.Iznos + a.Danok), 2) AS IznosSoDanok
FROM AnalStavr a LEFT JOIN Komint m ON m.Sifra_Kup = a.Sifra_Kup LEFT JOIN KatArt k ON k.Sifra_Art = a.Sifra_Art
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND (a.Sifra_Za = '1' OR (@PrikPrenosnici = 'D' AND a.Sifra_Za = '3'))
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || @Koi_OE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Datum_Dok_Od IS NULL OR a.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR a.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@TipDokProd IS NULL OR ',' || @TipDokProd || ',' LIKE '%,' || a.Sifra_Dok || ',%')
  AND (@Sifra_Kup IS NULL OR a.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE a.Sifra_Pat END AS INT) = CAST(@Sifra_Pat AS INT))
  AND (@KPod1 IS NULL OR CAST(m.Kdrugo1 AS INT) = @KPod1) AND (@KPod2 IS NULL OR CAST(m.Kdrugo2 AS INT) = @KPod2)
  AND (@KPod3 IS NULL OR CAST(m.Kdrugo3 AS INT) = @KPod3) AND (@KPod4 IS NULL OR CAST(m.Kdrugo4 AS INT) = @KPod4)
  AND (@KPod5 IS NULL OR CAST(m.Kdrugo5 AS INT) = @KPod5) AND (@KPod6 IS NULL OR CAST(m.Kdrugo6 AS INT) = @KPod6)
  AND (@KPod7 IS NULL OR CAST(m.Kdrugo7 AS INT) = @KPod7)
  AND (@APod1 IS NULL OR CAST(k.Drugo1 AS INT) = @APod1) AND (@APod2 IS NULL OR CAST(k.Drugo2 AS INT) = @APod2)
  AND (@APod3 IS NULL OR CAST(k.Drugo3 AS INT) = @APod3) AND (@APod4 IS NULL OR CAST(k.Drugo4 AS INT) = @APod4)
  AND (@APod5 IS NULL OR CAST(k.Drugo5 AS INT) = @APod5) AND (@APod6 IS NULL OR CAST(k.Drugo6 AS INT) = @APod6)
  AND (@APod7 IS NULL OR CAST(k.Drugo7 AS INT) = @APod7)
  AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
  AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
  AND (@Sifra_Tip IS NULL OR CAST(m.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT))
  AND (@TipKup IS NULL OR m.TipKup = @TipKup) AND (@Sifra_Nivo IS NULL OR m.Sifra_Nivo = @Sifra_Nivo)
  AND (@Sifra_Nal IS NULL OR a.Sifra_Nal = @Sifra_Nal) AND (@Broj_Nal IS NULL OR a.Broj_Nal = @Broj_Nal)
  AND (@Sifra_Gr IS NULL OR ',' || @Sifra_Gr || ',' LIKE '%,' || a.Sifra_Gr || ',%')
  AND (@Sifra_Podg IS NULL OR ',' || @Sifra_Podg || ',' LIKE '%,' || a.Sifra_Podg || ',%')
GROUP BY a.Sifra_OE, a.Sifra_Dok, a.Broj_Dok, a.Datum_Dok, a.Sifra_Kup, CASE WHEN @PoArtikli = 'D' THEN a.Sifra_Art END
ORDER BY a.Sifra_OE, a.Sifra_Dok, a.Broj_Dok, 7;
