-- Stand-in for SQL Server: procedure sp_ProdazbaNaKarticki (IzvMater.ArtSoSerBr.vb PromArtSoSerBr; a-promart
-- with Konfig SerBrDali D and "So ser br" ticked; also its "Izv dostava" and "Po gradovi" prints): the
-- sold cards, the output items (Stavr, direction I) carrying a serial number (KontrSer) between the
-- optional dates in unit @Sifra_OE (or the units of the list @Koi_OE), of articles @Sifra_Art_Od ..
-- @Sifra_Art_Do, to partner @Sifra_Kup, serial numbers @SeriskiBrOd .. @SeriskiBrDo: each with its
-- document, partner and town, quantity, price and value.
SELECT s.Datum_Dok, s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok, s.Sifra_Kup, k.ImeKup, k.SMesto, s.Sifra_Art, a.ImeArt,
       s.KontrSer AS SeriskiBr, s.Kolic, s.Cena, ROUND(s.Kolic * s.Cena, 2) AS Iznos
FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
WHERE s.VlIzl = 'I' AND IFNULL(s.KontrSer, '') <> ''
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || REPLACE(@Koi_OE, ' ', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR s.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR s.Datum_Dok < date(@Datum_Do, '+1 day'))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
  AND (@SeriskiBrOd IS NULL OR s.KontrSer >= @SeriskiBrOd) AND (@SeriskiBrDo IS NULL OR s.KontrSer <= @SeriskiBrDo)
ORDER BY s.Sifra_Art, s.KontrSer, s.Datum_Dok;
