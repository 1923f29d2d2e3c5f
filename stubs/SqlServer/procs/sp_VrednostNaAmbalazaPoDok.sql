-- Stand-in for SQL Server: procedure sp_VrednostNaAmbalazaPoDok, the value of plastic packaging by
-- document (a-spis_fakt "Vredn plastamb", IzvMater.ProdPeriodPP): per outgoing stored document (view
-- AnalStavr) its items of plastic packaging (articles in the packaging catalogue, KatAmb, with
-- DaliPlastika 'D'): quantity, weight (KatAmb.Tezina_Amb a piece) and value without and with tax.
-- Filters (a null one lets everything through): unit @Sifra_OE or the list @Koi_OE, the document
-- dates, the list of document types @TipDokProd, client, sales rep (@Sifra_Pat) and the clients'
-- cities (@Koi_Gradovi, a list of Komint.Sifra_Grad). The client classes (@KPod1..7, @Koi_Regioni,
-- @Sifra_Tip, @TipKup, @Sifra_Nivo) and @KomercKako have nothing here to act on. The caller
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
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Pat IS NULL OR s.Sifra_Pat = @Sifra_Pat)
  AND (@Koi_Gradovi IS NULL OR ',' || REPLACE(@Koi_Gradovi, ' ', '') || ',' LIKE '%,' || k.Sifra_Grad || ',%')
GROUP BY s.DokrID
ORDER BY s.Datum_Dok, s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok;
