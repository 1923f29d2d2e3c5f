-- Stand-in for SQL Server: procedure sp_Pregl_Sumaren_PoDok, the summary by document type
-- (a-sumpregl_podok, SumPreglPoTipDok): the stored material documents (@MaterDok 'D') in the unit
-- (@Sifra_OE, or the list @KoiOE) between the document dates, per type: how many, value without tax,
-- tax and value with tax. @PoKojDatum 'V' takes the dates as entry dates (Datum_Vnes); @Sifra_Oper
-- keeps the documents that operator prepared (Spremil). With @FinDok 'D' the financial documents
-- (ANFINDOK, by their date and their Sifra_Oper) are counted by type too: their value less tax and
-- their tax (Danok1, Danok2).
SELECT Sifra_Dok, ImeDok, VlIzl, COUNT(DISTINCT DokrID) AS BrojDok, SUM(Iznos) AS Iznos, SUM(Danok) AS Danok,
       SUM(Iznos) + SUM(Danok) AS IznosSoDanok
FROM AnalStavr
WHERE IFNULL(@MaterDok, 'D') = 'D'
  AND (@Sifra_OE IS NULL OR Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || Sifra_OE || ',%')
  AND (@Datum_Dok_Od IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN Datum_Vnes ELSE Datum_Dok END >= date(@Datum_Dok_Od))
  AND (@Datum_Dok_Do IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN Datum_Vnes ELSE Datum_Dok END < date(@Datum_Dok_Do, '+1 day'))
  AND (@Sifra_Oper IS NULL OR trim(Spremil) = @Sifra_Oper)
GROUP BY Sifra_Dok
UNION ALL
SELECT f.Sifra_Dok, t.ImeDok, t.Vl_Izl, COUNT(DISTINCT f.Sifra_OE || '/' || f.Broj_Dok), SUM(f.Dolzi + f.Pobaruva - f.Danok1 - f.Danok2),
       SUM(f.Danok1 + f.Danok2), SUM(f.Dolzi + f.Pobaruva)
FROM ANFINDOK f LEFT JOIN TipDok t ON t.Sifra_dok = f.Sifra_Dok
WHERE @FinDok = 'D'
  AND (@Sifra_OE IS NULL OR f.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || f.Sifra_OE || ',%')
  AND (@Datum_Dok_Od IS NULL OR f.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR f.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@Sifra_Oper IS NULL OR trim(f.Sifra_Oper) = @Sifra_Oper)
GROUP BY f.Sifra_Dok
ORDER BY Sifra_Dok;
