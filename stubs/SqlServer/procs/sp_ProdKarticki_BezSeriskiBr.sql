-- Stand-in for SQL Server: procedure sp_ProdKarticki_BezSeriskiBr (IzvMater.ArtSoSerBr.vb PromArtSoSerBr;
-- a-promart with Konfig SerBrDali D, "So ser br" and "Bez ser br" ticked): the cards sold without a
-- serial number, the output items (Stavr, direction I) with no KontrSer of articles that carry serial
-- numbers on other items, between the optional dates in unit @Sifra_OE (or the list @Koi_OE), of the
-- article range and partner given: each with its document, partner, quantity and value. Named only:
-- @SeriskiBrOd / @SeriskiBrDo (a-promart's serial number range, which these items, sold without one,
-- never fall in).
SELECT s.Datum_Dok, s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok, s.Sifra_Kup, k.ImeKup, s.Sifra_Art, a.ImeArt,
       s.Kolic, s.Cena, ROUND(s.Kolic * s.Cena, 2) AS Iznos
FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
WHERE s.VlIzl = 'I' AND IFNULL(s.KontrSer, '') = ''
  AND s.Sifra_Art IN (SELECT Sifra_Art FROM Stavr WHERE IFNULL(KontrSer, '') <> '')
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || REPLACE(@Koi_OE, ' ', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR s.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR s.Datum_Dok < date(@Datum_Do, '+1 day'))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
ORDER BY s.Sifra_Art, s.Datum_Dok;
