-- Stand-in for SQL Server: procedure sp_Pregl_Sumaren_PoDok, the summary by document type
-- (a-sumpregl_podok, SumPreglPoTipDok): the stored material documents (@MaterDok 'D') in the unit
-- (@Sifra_OE, or the list @KoiOE) between the document dates, per type: how many, value without tax,
-- tax and value with tax. @PoKojDatum 'V' takes the dates as entry dates (Datum_Vnes); @Sifra_Oper
-- keeps the documents that operator prepared (Spremil).
SELECT Sifra_Dok, ImeDok, VlIzl, COUNT(DISTINCT DokrID) AS BrojDok, SUM(Iznos) AS Iznos, SUM(Danok) AS Danok,
       SUM(Iznos) + SUM(Danok) AS IznosSoDanok
FROM AnalStavr
WHERE IFNULL(@MaterDok, 'D') = 'D'
  AND (@Sifra_OE IS NULL OR Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || Sifra_OE || ',%')
  AND (@Datum_Dok_Od IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN Datum_Vnes ELSE Datum_Dok END >= date(@Datum_Dok_Od))
  AND (@Datum_Dok_Do IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN Datum_Vnes ELSE Datum_Dok END < date(@Datum_Dok_Do, '+1 day'))
  AND (@Sifra_Oper IS NULL OR trim(Spremil) = @Sifra_Oper)
GROUP BY Sifra_Dok
ORDER BY Sifra_Dok;
