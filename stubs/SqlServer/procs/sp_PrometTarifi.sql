-- Stand-in for SQL Server: procedure sp_PrometTarifi, the turnover by tax rate (a-promtar, IzvMater.PromTar):
-- the items of the stored documents of direction @VlIzl in the unit (@Sifra_OE, or the list @KoiOE)
-- between the document dates, of type @Sifra_Dok or journal type @Sifra_Nal, summed per tax rate:
-- value without tax, discount, tax, value with tax and the purchase value (Nabavna).
SELECT a.PTar, a.POsn, SUM(a.Kolic) AS Kolic, SUM(a.Iznos) AS Iznos, SUM(a.Rabat) AS Rabat, SUM(a.Danok) AS Danok,
       SUM(a.Iznos) + SUM(a.Danok) AS IznosSoDanok, ROUND(SUM(a.Kolic * a.NabCena), 2) AS Nabavna
FROM AnalStavr a
WHERE (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@VlIzl IS NULL OR a.VlIzl = @VlIzl) AND (@Sifra_Dok IS NULL OR a.Sifra_Dok = @Sifra_Dok) AND (@Sifra_Nal IS NULL OR a.Sifra_Nal = @Sifra_Nal)
  AND (@Datum_Dok_Od IS NULL OR a.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR a.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
GROUP BY a.POsn, a.PTar
ORDER BY a.POsn DESC;
