-- Stand-in for SQL Server: procedure sp_OdjavaNaKarticki (IzvMaterijalno.vb OdjavaSerBr; a-odjava with
-- Konfig SerBrDali D and "So ser br" ticked): the sign-off of cards, the output items (Stavr,
-- direction I) carrying a serial number (KontrSer) between the optional dates in unit @Sifra_OE (or
-- the units of the list @Koi_OE), of articles @Sifra_Art_Od .. @Sifra_Art_Do, group, subgroup,
-- division, @Drugo1..7, partner @Sifra_Kup and serial numbers @SeriskiBrOd .. @SeriskiBrDo: each with
-- its partner, document, quantity, price and value.
SELECT s.Sifra_Kup, k.ImeKup, s.Sifra_Art, a.ImeArt, a.EdMera, s.KontrSer AS SeriskiBr, s.Datum_Dok, s.Sifra_OE,
       s.Sifra_Dok, s.Broj_Dok, s.Kolic, s.Cena, ROUND(s.Kolic * s.Cena, 2) AS Iznos
FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE s.VlIzl = 'I' AND IFNULL(s.KontrSer, '') <> ''
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || REPLACE(@Koi_OE, ' ', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR s.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR s.Datum_Dok < date(@Datum_Do, '+1 day'))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
  AND (@SeriskiBrOd IS NULL OR s.KontrSer >= @SeriskiBrOd) AND (@SeriskiBrDo IS NULL OR s.KontrSer <= @SeriskiBrDo)
  AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Div IS NULL OR a.sifra_div = @Sifra_Div)
  AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3)
  AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR a.Drugo6 = @Drugo6)
  AND (@Drugo7 IS NULL OR a.Drugo7 = @Drugo7)
ORDER BY s.Sifra_Kup, s.Sifra_Art, s.KontrSer, s.Datum_Dok;
