-- Stand-in for SQL Server: procedure sp_SpisokNaFakturi (IzvMater.ProdPeriodPP, a-spis_fakt): the list of
-- the stored outgoing invoices to buyers in a period (AnalStavr) with the screen's filters (unit or
-- units, dates, document types, buyer, salesman, journal type and number, group, subgroup); one row
-- an invoice with its value without tax, tax and with tax, or with @PoArtikli 'D' one row an
-- invoice's article.
SELECT a.Sifra_OE, a.Sifra_Dok, a.Broj_Dok, a.Datum_Dok, a.Sifra_Kup, MIN(a.ImeKup) AS ImeKup,
       CASE WHEN @PoArtikli = 'D' THEN a.Sifra_Art END AS Sifra_Art, CASE WHEN @PoArtikli = 'D' THEN MIN(a.ImeArt) END AS ImeArt,
       SUM(a.Kolic) AS Kolic, SUM(a.Iznos) AS Iznos, SUM(a.Danok) AS Danok, ROUND(SUM(a.Iznos + a.Danok), 2) AS IznosSoDanok
FROM AnalStavr a
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND a.Sifra_Za = '1'
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || @Koi_OE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Datum_Dok_Od IS NULL OR a.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR a.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@TipDokProd IS NULL OR ',' || @TipDokProd || ',' LIKE '%,' || a.Sifra_Dok || ',%')
  AND (@Sifra_Kup IS NULL OR a.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Pat IS NULL OR a.Sifra_Pat = @Sifra_Pat)
  AND (@Sifra_Nal IS NULL OR a.Sifra_Nal = @Sifra_Nal) AND (@Broj_Nal IS NULL OR a.Broj_Nal = @Broj_Nal)
  AND (@Sifra_Gr IS NULL OR ',' || @Sifra_Gr || ',' LIKE '%,' || a.Sifra_Gr || ',%')
  AND (@Sifra_Podg IS NULL OR ',' || @Sifra_Podg || ',' LIKE '%,' || a.Sifra_Podg || ',%')
GROUP BY a.Sifra_OE, a.Sifra_Dok, a.Broj_Dok, a.Datum_Dok, a.Sifra_Kup, CASE WHEN @PoArtikli = 'D' THEN a.Sifra_Art END
ORDER BY a.Sifra_OE, a.Sifra_Dok, a.Broj_Dok, 7;
