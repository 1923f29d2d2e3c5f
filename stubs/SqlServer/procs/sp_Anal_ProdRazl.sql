-- Stand-in for SQL Server: procedure sp_Anal_ProdRazl, the analytics of retail price-difference
-- documents (a-anal_razlprod, IzvFin.AnalRazlProd): their items with the unit, the dates and the
-- document numbers the screen filters on; an increase in Vlez, a decrease in Izlez.
SELECT r.Sifra_oe, o.ImeOrg, r.Broj_RazlProd, r.Datum_Dok, r.Sifra_Art, IFNULL(k.ImeArt, '') AS ImeArt, r.PTar, r.POsn,
       r.Kolic, r.StaraCena, r.NovaCena, CASE WHEN r.VlIzl = 'V' THEN r.Iznos_Razl ELSE 0 END AS Vlez,
       CASE WHEN r.VlIzl = 'V' THEN 0 ELSE r.Iznos_Razl END AS Izlez, r.Sifra_nal, r.Broj_nal
FROM RazlProd r LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_Art LEFT JOIN OrgEd o ON o.Sifra_OE = r.Sifra_oe
WHERE (@Sifra_Oe IS NULL OR r.Sifra_oe = @Sifra_Oe)
  AND (@Datum_Dok_Od IS NULL OR r.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR r.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@Broj_RazlProd_Od IS NULL OR r.Broj_RazlProd >= @Broj_RazlProd_Od) AND (@Broj_RazlProd_Do IS NULL OR r.Broj_RazlProd <= @Broj_RazlProd_Do)
ORDER BY r.Sifra_oe, r.Broj_RazlProd, r.rowid;
