-- Stand-in for SQL Server: procedure sp_ProdPoArt_Jallalor (IzvMater.ProdPeriodPP, a-prod_per_art): the
-- sales in a period by invoice and article, from the stored outgoing documents (AnalStavr) with the
-- screen's filters (unit or units, dates, document types, buyer, salesman, articles, group,
-- subgroup); one row a document's article with its quantity, price and value without and with tax.
SELECT a.Sifra_OE, a.Sifra_Dok, a.Broj_Dok, a.Datum_Dok, a.Sifra_Kup, MIN(a.ImeKup) AS ImeKup, a.Sifra_Art,
       MIN(a.ImeArt) AS ImeArt, MIN(a.EdMera) AS EdMera, SUM(a.Kolic) AS Kolic, MIN(a.DokCena) AS Cena, SUM(a.Iznos) AS Iznos,
       SUM(a.Danok) AS Danok, ROUND(SUM(a.Iznos + a.Danok), 2) AS IznosSoDanok
FROM AnalStavr a
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND a.Sifra_Za = '1'
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || @Koi_OE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Datum_Dok_Od IS NULL OR a.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR a.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@TipDokProd IS NULL OR ',' || @TipDokProd || ',' LIKE '%,' || a.Sifra_Dok || ',%')
  AND (@Sifra_Kup IS NULL OR a.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Pat IS NULL OR a.Sifra_Pat = @Sifra_Pat)
  AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR ',' || @Sifra_Gr || ',' LIKE '%,' || a.Sifra_Gr || ',%')
  AND (@Sifra_Podg IS NULL OR ',' || @Sifra_Podg || ',' LIKE '%,' || a.Sifra_Podg || ',%')
GROUP BY a.Sifra_OE, a.Sifra_Dok, a.Broj_Dok, a.Datum_Dok, a.Sifra_Kup, a.Sifra_Art
ORDER BY a.Sifra_OE, a.Sifra_Dok, a.Broj_Dok, a.Sifra_Art;
