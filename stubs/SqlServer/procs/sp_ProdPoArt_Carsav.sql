-- Stand-in for SQL Server: procedure sp_ProdPoArt_Carsav (IzvMater.SofMagPP, a-prod_sofmag): the sales of
-- a unit or of the listed warehouses in a period by article (AnalStavr, outgoing to buyers), with
-- the article range; quantity, value without tax and with tax.
SELECT a.Sifra_Art, MIN(a.ImeArt) AS ImeArt, MIN(a.EdMera) AS EdMera, SUM(a.Kolic) AS Kolic, SUM(a.Iznos) AS Iznos,
       ROUND(SUM(a.Iznos + a.Danok), 2) AS IznosSoDanok
FROM AnalStavr a
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND a.Sifra_Za = '1'
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || @Koi_OE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Datum_Dok_Od IS NULL OR a.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR a.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
GROUP BY a.Sifra_Art
ORDER BY a.Sifra_Art;
