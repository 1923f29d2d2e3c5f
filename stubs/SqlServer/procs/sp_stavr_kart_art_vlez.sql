-- Stand-in for SQL Server: procedure sp_stavr_kart_art_vlez (IzvMater.KarticaArtikalSamoVlez.vb KarticaArtikalSamoVlez:
-- F9 "Kartica za komintent" on an item of a-matdok's receipt, or of an order): the inputs (Stavr,
-- direction V) of article @Sifra_Art, from supplier @Sifra_Kup when given, in unit @Sifra_OE or the
-- units of group @KoiOE (SGrOrg) when given, between the optional document dates: each with its
-- document, supplier, quantity, price and value.
SELECT s.Datum_Dok, s.Sifra_Dok, s.Broj_Dok, s.Sifra_OE, s.VlIzl, s.Sifra_Kup, k.ImeKup,
       s.Kolic AS Vlez, 0 AS Izlez, s.Cena, ROUND(s.Kolic * s.Cena, 2) AS Iznos, a.ImeArt, a.EdMera
FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
WHERE s.VlIzl = 'V' AND s.Sifra_Art = @Sifra_Art
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR @KoiOE = '' OR s.Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @KoiOE))
  AND (@Datum_Dok_Od IS NULL OR s.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR s.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
ORDER BY s.Datum_Dok, s.DokID;
