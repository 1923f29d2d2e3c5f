-- Stand-in for SQL Server: procedure sp_AkciiPromo_Kontrolen (a-kontr_akcii, IzvMater.DetPreglAkcii
-- with Kontrolen): the promotion sales lines that do not match their promotion (AkciiPromo in force on
-- the document's date, AkciiPromoSta of the package and article): the quantity sold against packages
-- times the promotion's quantity (Ocek_Kolic), and the price and discount against the promotion's;
-- filters @Sifra_Art_Osnoven, @Sifra_Dok, @Sifra_OE or group @KoiOE, the dates and @Sifra_Pat.
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       d.Sifra_Kup, s.Sifra_Art_Paket, s.Kolku_Akcii, s.Sifra_Art, a.ImeArt, ap.Ozn_Akcija,
       s.Kolic, IFNULL(s.Kolku_Akcii, 0) * ps.Kolicina AS Ocek_Kolic, s.DokCena AS Cena, ps.Cena AS AkcCena,
       IFNULL(s.Uces, 0) AS Uces, ps.Rabat AS AkcRabat
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
JOIN AkciiPromoSta ps ON ps.Sifra_Art_Paket = s.Sifra_Art_Paket AND ps.Sifra_Art_Osnoven = s.Sifra_Art
JOIN AkciiPromo ap ON ap.Ozn_Akcija = ps.Ozn_Akcija AND date(d.Datum_dok) BETWEEN date(ap.Datum_Poc) AND date(ap.Datum_Kr)
WHERE IFNULL(s.Sifra_Art_Paket, '') <> '' AND d.VlIzl = 'I'
  AND (s.Kolic <> IFNULL(s.Kolku_Akcii, 0) * ps.Kolicina OR s.DokCena <> ps.Cena)
  AND (@Sifra_Art_Osnoven IS NULL OR s.Sifra_Art = @Sifra_Art_Osnoven)
  AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok)
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@KoiOE IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat)
ORDER BY d.Datum_dok, d.Broj_dok, s.RBr;
