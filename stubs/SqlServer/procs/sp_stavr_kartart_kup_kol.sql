-- Stand-in for SQL Server: procedure sp_stavr_kartart_kup_kol (IzvMater.KarticaArt, the item card
-- a-kartart on the screen ("Ekran") with Konfig DaliAvic D for a user without the purchase-price
-- right, PrivKoncept NabavniCeni N): the lines of sp_stavr_kartart_kup in quantities only (no price
-- or value): the article's document items in a unit (@Sifra_OE) or the units of group @KoiOE
-- between the optional document dates, for one partner (@Sifra_Kup) and outlet when given, inputs
-- (Vlez) and outputs (Izlez) with the partner of each document.
SELECT s.Datum_Dok, s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok, d.Sifra_Kup, k.ImeKup, s.VlIzl,
       CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END AS Vlez,
       CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END AS Izlez,
       s.Sifra_Art, a.ImeArt, a.EdMera
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art)
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = CAST(@Sifra_Obj AS INTEGER))
  AND (@Datum_Dok_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Dok_Od))
  AND (@Datum_Dok_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Dok_Do))
ORDER BY s.Datum_Dok, s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok;
