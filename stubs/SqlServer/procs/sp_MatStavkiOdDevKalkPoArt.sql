-- Stand-in for SQL Server: procedure sp_MatStavkiOdDevKalkPoArt, the analytics of foreign-currency
-- calculations by article (a-anal_devkalk "Po art", IzvMater.AnalDevKalk): the items of the stored
-- incoming material documents in a currency (Dokr.KojaVal) that sp_MatStavkiOdDevKalkSum lists (the
-- same filters, and the article range @Sifra_Art_Od to @Sifra_Art_Do), summed per article: quantity,
-- value in the currency (DevIznos), in denars at each document's rate (Iznos) and the average price in
-- denars (Cena).
SELECT a.Sifra_Art, MIN(a.ImeArt) AS ImeArt, MIN(a.EdMera) AS EdMera, SUM(a.Kolic) AS Kolic, SUM(a.Iznos) AS DevIznos,
       ROUND(SUM(a.Iznos * d.Kurs), 2) AS Iznos, ROUND(SUM(a.Iznos * d.Kurs) / NULLIF(SUM(a.Kolic), 0), 4) AS Cena
FROM AnalStavr a JOIN Dokr d ON d.DokrID = a.DokrID
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'V' AND IFNULL(d.KojaVal, '') NOT IN ('', 'MKD', 'DEN')
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Sifra_Nal IS NULL OR a.Sifra_Nal = @Sifra_Nal) AND (@Sifra_Dok IS NULL OR a.Sifra_Dok = @Sifra_Dok)
  AND (@Broj_Nal_Od IS NULL OR a.Broj_Nal >= @Broj_Nal_Od) AND (@Broj_Nal_Do IS NULL OR a.Broj_Nal <= @Broj_Nal_Do)
  AND (@Broj_Dok_Od IS NULL OR a.Broj_Dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR a.Broj_Dok <= @Broj_Dok_Do)
  AND (@Sifra_Kup IS NULL OR a.Sifra_Kup = @Sifra_Kup) AND (@Kto IS NULL OR d.Kto = @Kto)
  AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Datum_Dok_Od IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN a.Datum_Vnes ELSE a.Datum_Dok END >= date(@Datum_Dok_Od))
  AND (@Datum_Dok_Do IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN a.Datum_Vnes ELSE a.Datum_Dok END < date(@Datum_Dok_Do, '+1 day'))
GROUP BY a.Sifra_Art
ORDER BY a.Sifra_Art;
