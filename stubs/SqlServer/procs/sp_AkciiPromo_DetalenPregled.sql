-- Stand-in for SQL Server: procedure sp_AkciiPromo_DetalenPregled (a-detpregl_akcii, IzvMater.DetPreglAkcii):
-- each sales line that carries a promotion package (Stavr.Sifra_Art_Paket) with its document, buyer,
-- quantity, price, discount and value without tax; filters @Sifra_Art_Osnoven, @Sifra_Art_Paket,
-- @Sifra_OE or group @KoiOE, the dates and @Sifra_Pat.
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       d.Sifra_Kup, k.ImeKup, d.Sifra_Pat, s.Sifra_Art_Paket, pa.ImeArt AS ImePaket, s.Kolku_Akcii,
       s.Sifra_Art, a.ImeArt, s.Kolic, s.DokCena AS Cena, IFNULL(s.Uces, 0) AS Uces,
       ROUND(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS Iznos
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN KatArt pa ON pa.Sifra_Art = s.Sifra_Art_Paket
WHERE IFNULL(s.Sifra_Art_Paket, '') <> '' AND d.VlIzl = 'I'
  AND (@Sifra_Art_Osnoven IS NULL OR s.Sifra_Art = @Sifra_Art_Osnoven)
  AND (@Sifra_Art_Paket IS NULL OR s.Sifra_Art_Paket = @Sifra_Art_Paket)
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@KoiOE IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat)
ORDER BY d.Datum_dok, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, s.RBr;
