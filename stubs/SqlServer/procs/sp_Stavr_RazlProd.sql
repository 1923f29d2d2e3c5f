-- Stand-in for SQL Server: procedure sp_Stavr_RazlProd, the price differences on the item card
-- (a-kartart, IzvMater.KarticaArtikal): the retail price differences (RazlProd) of article
-- @Sifra_Art in the unit (@Sifra_OE, or the list @KoiOE, all when both are null) between the
-- optional document dates, as rows (an increase in Vr_Vlez, a decrease in Vr_Izlez), with tax when
-- @SoDDV is 'D'; outputs @PrethVr_Vlez and @PrethVr_Izlez, the same sums before @Datum_Dok_Od. With
-- the journal dates @Datum_Nal_Od/@Datum_Nal_Do only differences booked (Nalozi of Sifra_nal/Broj_nal)
-- up to @Datum_Nal_Do count, those booked before @Datum_Nal_Od in the outputs.
DROP TABLE IF EXISTS temp.RazlProdArt;
CREATE TEMP TABLE RazlProdArt AS
SELECT r.Datum_Dok, r.Broj_RazlProd, r.Sifra_oe AS Sifra_OE, r.VlIzl, r.Kolic, r.StaraCena, r.NovaCena,
       IFNULL(r.Iznos_Razl, 0) * CASE WHEN @SoDDV = 'D' AND IFNULL(r.DanVredn, 'N') <> 'D' THEN 1 + IFNULL(r.POsn, 0) / 100.0
                                      WHEN @SoDDV = 'N' AND r.DanVredn = 'D' THEN 1 / (1 + IFNULL(r.POsn, 0) / 100.0) ELSE 1 END AS Iznos,
       @Datum_Dok_Od IS NOT NULL AND r.Datum_Dok < date(@Datum_Dok_Od)
         OR (@Datum_Nal_Od IS NOT NULL AND (SELECT date(n.Datum_Nal) FROM Nalozi n WHERE n.Sifra_Nal = r.Sifra_nal AND n.Broj_Nal = r.Broj_nal) < date(@Datum_Nal_Od)) AS Pred
FROM RazlProd r
WHERE r.Sifra_Art = @Sifra_Art
  AND (@Sifra_OE IS NULL OR r.Sifra_oe = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || r.Sifra_oe || ',%')
  AND (@Datum_Dok_Do IS NULL OR r.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@Datum_Nal_Od IS NULL AND @Datum_Nal_Do IS NULL OR (SELECT date(n.Datum_Nal) FROM Nalozi n WHERE n.Sifra_Nal = r.Sifra_nal AND n.Broj_Nal = r.Broj_nal) <= date(IFNULL(@Datum_Nal_Do, '9999-12-31')));
SELECT Datum_Dok, Broj_RazlProd, Sifra_OE, VlIzl, Kolic, StaraCena, NovaCena,
       ROUND(CASE WHEN VlIzl = 'V' THEN Iznos ELSE 0 END, 2) AS Vr_Vlez, ROUND(CASE WHEN VlIzl = 'I' THEN Iznos ELSE 0 END, 2) AS Vr_Izlez
FROM RazlProdArt WHERE NOT Pred ORDER BY Datum_Dok, Broj_RazlProd;
SELECT ROUND(SUM(CASE WHEN VlIzl = 'V' THEN Iznos END), 4) AS PrethVr_Vlez, ROUND(SUM(CASE WHEN VlIzl = 'I' THEN Iznos END), 4) AS PrethVr_Izlez
FROM RazlProdArt WHERE Pred;
DROP TABLE temp.RazlProdArt;
