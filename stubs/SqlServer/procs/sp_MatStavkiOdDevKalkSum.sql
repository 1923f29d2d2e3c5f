-- Stand-in for SQL Server: procedure sp_MatStavkiOdDevKalkSum, the analytics of foreign-currency
-- calculations (a-anal_devkalk, IzvMater.AnalDevKalk): the stored incoming material documents in a
-- currency (Dokr.KojaVal), one row a document, with the screen's filters (unit or units, journal
-- and document type and numbers, supplier, account, dates of the document, or of entry with
-- @PoKojDatum 'V'). DevIznos is the invoice value in the currency, Iznos in denars at the
-- document's rate, Trosoci the costs added (Dokr.PTrosok) and NabVrednost the two together.
SELECT MIN(a.Sifra_OE) AS Sifra_OE, MIN(a.Sifra_Dok) AS Sifra_Dok, MIN(a.Broj_Dok) AS Broj_Dok, MIN(a.Datum_Dok) AS Datum_Dok,
       MIN(a.Sifra_Nal) AS Sifra_Nal, MIN(a.Broj_Nal) AS Broj_Nal, MIN(a.Sifra_Kup) AS Sifra_Kup, MIN(a.ImeKup) AS ImeKup,
       d.KojaVal, d.Kurs, SUM(a.Iznos) AS DevIznos, ROUND(SUM(a.Iznos * d.Kurs), 2) AS Iznos, IFNULL(d.PTrosok, 0) AS Trosoci,
       ROUND(SUM(a.Iznos * d.Kurs), 2) + IFNULL(d.PTrosok, 0) AS NabVrednost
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
GROUP BY a.DokrID
ORDER BY MIN(a.Sifra_OE), MIN(a.Datum_Dok), MIN(a.Broj_Dok);
