-- Stand-in for SQL Server: procedure sp_Anal_DevFra, the analytics of foreign-currency invoices
-- (a-anal_devfakt, IzvMater.AnalDevFra): the stored outgoing material documents in a currency
-- (Dokr.KojaVal) of unit @Sifra_OE or the units @KoiOE, between the dates, of the types @TipDok and
-- buyer @Sifra_Kup; one row a document, or with @PoArtikli 'D' one row an article. DevIznos is
-- the value without tax in the currency (the items' prices are in it), Iznos in denars at the
-- document's rate, Danok the tax in denars. @PoTarifi 'D' ("Po tarifi") splits each row by the items'
-- tax rate (POsn).
SELECT CASE WHEN @PoArtikli = 'D' THEN NULL ELSE MIN(a.Sifra_OE) END AS Sifra_OE,
       CASE WHEN @PoArtikli = 'D' THEN NULL ELSE MIN(a.Sifra_Dok) END AS Sifra_Dok,
       CASE WHEN @PoArtikli = 'D' THEN NULL ELSE MIN(a.Broj_Dok) END AS Broj_Dok,
       CASE WHEN @PoArtikli = 'D' THEN NULL ELSE MIN(a.Datum_Dok) END AS Datum_Dok,
       CASE WHEN @PoArtikli = 'D' THEN NULL ELSE MIN(a.Sifra_Kup) END AS Sifra_Kup,
       CASE WHEN @PoArtikli = 'D' THEN NULL ELSE MIN(a.ImeKup) END AS ImeKup,
       CASE WHEN @PoArtikli = 'D' THEN a.Sifra_Art END AS Sifra_Art, CASE WHEN @PoArtikli = 'D' THEN MIN(a.ImeArt) END AS ImeArt,
       SUM(a.Kolic) AS Kolic, d.KojaVal, CASE WHEN @PoArtikli = 'D' THEN NULL ELSE d.Kurs END AS Kurs,
       CASE WHEN @PoTarifi = 'D' THEN a.POsn END AS POsn, SUM(a.Iznos) AS DevIznos, ROUND(SUM(a.Iznos * d.Kurs), 2) AS Iznos, ROUND(SUM(a.Danok * d.Kurs), 2) AS Danok
FROM AnalStavr a JOIN Dokr d ON d.DokrID = a.DokrID
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND IFNULL(d.KojaVal, '') NOT IN ('', 'MKD', 'DEN')
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@TipDok IS NULL OR ',' || @TipDok || ',' LIKE '%,' || a.Sifra_Dok || ',%') AND (@Sifra_Kup IS NULL OR a.Sifra_Kup = @Sifra_Kup)
  AND (@Datum_Od IS NULL OR a.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR a.Datum_Dok < date(@Datum_Do, '+1 day'))
GROUP BY CASE WHEN @PoArtikli = 'D' THEN a.Sifra_Art ELSE a.DokrID END, d.KojaVal, CASE WHEN @PoTarifi = 'D' THEN a.POsn END
ORDER BY MIN(a.Sifra_OE), MIN(a.Datum_Dok), a.Sifra_Art;
