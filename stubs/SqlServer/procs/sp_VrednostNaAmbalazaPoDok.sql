-- Stand-in for SQL Server: procedure sp_VrednostNaAmbalazaPoDok, the value of plastic packaging by
-- document (a-spis_fakt "Vredn plastamb", IzvMater.ProdPeriodPP): per outgoing stored document (view
-- AnalStavr) its items of plastic packaging (articles in the packaging catalogue, KatAmb, with
-- DaliPlastika 'D'): quantity, weight (KatAmb.Tezina_Amb a piece) and value without and with tax.
-- Filters (a null one lets everything through): unit @Sifra_OE or the list @Koi_OE, the document
-- dates, the list of document types @TipDokProd, client, sales rep (@Sifra_Pat; @KomercKako T
-- takes the client's present one, Komint.Sifra_Pat) and the client's towns (@Koi_Gradovi, a list of
-- Komint.Sifra_Grad), regions (@Koi_Regioni), divisions (@KPod1..7, Komint.Kdrugo1..7), kind
-- (@Sifra_Tip), type (@TipKup) and level (@Sifra_Nivo). The caller
-- (IzvMater.ProdPeriodPP) sends this report kind no article range, @Lokacija, @APod1..7, @Sifra_Drg,
-- @Sifra_Drg1, @ZamenetiArt, @Sifra_Gr, @Sifra_Podg, @Sifra_Nal, @Broj_Nal, @PrikPrenosnici or
-- @PoArtikli: those go to its other report kinds' procedures only.
SELECT s.Sifra_OE, s.Sifra_Dok, s.ImeDok, s.Broj_Dok, s.Datum_Dok, s.Sifra_Kup, s.ImeKup,
       SUM(s.Kolic) AS Kolic, ROUND(SUM(s.Kolic * IFNULL(m.Tezina_Amb, 0)), 3) AS Tezina,
       SUM(s.Iznos) AS Iznos, SUM(s.Iznos) + SUM(s.Danok) AS IznosSoDanok
FROM AnalStavr s JOIN KatAmb m ON m.Sifra_Amb = s.Sifra_Art
LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
WHERE m.DaliPlastika = 'D' AND s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || REPLACE(@Koi_OE, ' ', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Datum_Dok_Od IS NULL OR s.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR s.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@TipDokProd IS NULL OR ',' || REPLACE(REPLACE(@TipDokProd, '''', ''), ' ', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN k.Sifra_Pat ELSE s.Sifra_Pat END AS INT) = CAST(@Sifra_Pat AS INT))
  AND (@Koi_Gradovi IS NULL OR ',' || REPLACE(@Koi_Gradovi, ' ', '') || ',' LIKE '%,' || k.Sifra_Grad || ',%')
  AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || k.Sifra_reg || ',') > 0)
  AND (@KPod1 IS NULL OR CAST(k.Kdrugo1 AS INT) = @KPod1) AND (@KPod2 IS NULL OR CAST(k.Kdrugo2 AS INT) = @KPod2)
  AND (@KPod3 IS NULL OR CAST(k.Kdrugo3 AS INT) = @KPod3) AND (@KPod4 IS NULL OR CAST(k.Kdrugo4 AS INT) = @KPod4)
  AND (@KPod5 IS NULL OR CAST(k.Kdrugo5 AS INT) = @KPod5) AND (@KPod6 IS NULL OR CAST(k.Kdrugo6 AS INT) = @KPod6)
  AND (@KPod7 IS NULL OR CAST(k.Kdrugo7 AS INT) = @KPod7)
  AND (@Sifra_Tip IS NULL OR CAST(k.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT))
  AND (@TipKup IS NULL OR k.TipKup = @TipKup) AND (@Sifra_Nivo IS NULL OR k.Sifra_Nivo = @Sifra_Nivo)
GROUP BY s.DokrID
ORDER BY s.Datum_Dok, s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok;
