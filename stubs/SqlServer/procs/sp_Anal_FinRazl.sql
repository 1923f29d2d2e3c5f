-- Stand-in for SQL Server: procedure sp_Anal_FinRazl, the analytics of financial-difference
-- documents (a-anal_finrazl, IzvFin.AnalFinRazl): their items with the unit, the dates and the
-- document numbers the screen filters on; an increase in Vlez, a decrease in Izlez.
SELECT r.Sifra_oe, o.ImeOrg, r.Broj_RazlFin, r.Datum_Dok, r.Sifra_Art, IFNULL(k.ImeArt, '') AS ImeArt, r.PTar, r.POsn,
       CASE WHEN r.VlIzl = 'V' THEN r.Iznos_Razl ELSE 0 END AS Vlez,
       CASE WHEN r.VlIzl = 'V' THEN 0 ELSE r.Iznos_Razl END AS Izlez, r.Sifra_nal, r.Broj_nal
FROM RazlFin r LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_Art LEFT JOIN OrgEd o ON o.Sifra_OE = r.Sifra_oe
WHERE (@Sifra_Oe IS NULL OR r.Sifra_oe = @Sifra_Oe)
  AND (@Datum_Dok_Od IS NULL OR r.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR r.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@Broj_RazlFin_Od IS NULL OR r.Broj_RazlFin >= @Broj_RazlFin_Od) AND (@Broj_RazlFin_Do IS NULL OR r.Broj_RazlFin <= @Broj_RazlFin_Do)
ORDER BY r.Sifra_oe, r.Broj_RazlFin, r.rowid;
