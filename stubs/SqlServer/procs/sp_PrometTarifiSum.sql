-- Stand-in for SQL Server: procedure sp_PrometTarifiSum, the turnover by tax rate in sums (a-promtar
-- without "Stavki", IzvMater.PromTar): the items of the stored documents (view AnalStavr) of direction
-- @VlIzl in unit @Sifra_OE (or the list @KoiOE) between the document dates, of type @Sifra_Dok and
-- journal type @Sifra_Nal (with @KFSifra_Nal 'D' every journal type but that one), summed per tax
-- rate: the number of documents, value without tax, discount, tax, value with tax and the purchase
-- value (Nabavna); with the journal dates @Datum_Nal_Od/@Datum_Nal_Do only the documents booked in a
-- journal (Nalozi of Sifra_nal/Broj_nal) dated between them.
SELECT a.PTar, a.POsn, COUNT(DISTINCT a.DokrID) AS BrDok, SUM(a.Iznos) AS Iznos, SUM(a.Rabat) AS Rabat, SUM(a.Danok) AS Danok,
       SUM(a.Iznos) + SUM(a.Danok) AS IznosSoDanok, ROUND(SUM(a.Kolic * a.NabCena), 2) AS Nabavna
FROM AnalStavr a
WHERE a.Sifra_Art IS NOT NULL
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@VlIzl IS NULL OR a.VlIzl = @VlIzl) AND (@Sifra_Dok IS NULL OR a.Sifra_Dok = @Sifra_Dok)
  AND (@Sifra_Nal IS NULL OR (IFNULL(@KFSifra_Nal, 'N') <> 'D' AND a.Sifra_Nal = @Sifra_Nal) OR (@KFSifra_Nal = 'D' AND IFNULL(a.Sifra_Nal, -1) <> @Sifra_Nal))
  AND (@Datum_Dok_Od IS NULL OR a.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR a.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@Datum_Nal_Od IS NULL AND @Datum_Nal_Do IS NULL OR EXISTS (SELECT 1 FROM Nalozi n WHERE n.Sifra_Nal = a.Sifra_Nal AND n.Broj_Nal = a.Broj_Nal
       AND (@Datum_Nal_Od IS NULL OR date(n.Datum_Nal) >= date(@Datum_Nal_Od)) AND (@Datum_Nal_Do IS NULL OR date(n.Datum_Nal) <= date(@Datum_Nal_Do))))
GROUP BY a.POsn, a.PTar
ORDER BY a.POsn DESC;
