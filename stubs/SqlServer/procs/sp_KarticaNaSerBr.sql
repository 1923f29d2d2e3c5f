-- Stand-in for SQL Server: procedure sp_KarticaNaSerBr (IzvMater.KarticaArtSostAmb.vb KartArtSerBr; a-kartart with a
-- serial number typed, Konfig SerBrDali or SerBrIzv D): the card of article @Sifra_Art for serial
-- number @SeriskiBr: the stored document items (Stavr) carrying that serial number (KontrSer) between
-- the optional dates, each with its document, unit, partner, direction, quantity in or out and price.
SELECT s.Datum_Dok, s.Sifra_OE, s.Sifra_Dok, t.ImeDok, s.Broj_Dok, s.Sifra_Kup, k.ImeKup, s.VlIzl, s.KontrSer AS SeriskiBr,
       CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END AS Vlez, CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END AS Izlez,
       s.Cena, ROUND(s.Kolic * s.Cena, 2) AS Iznos, a.ImeArt, a.EdMera
FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN TipDok t ON t.Sifra_dok = s.Sifra_Dok LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
WHERE s.Sifra_Art = @Sifra_Art AND s.KontrSer = @SeriskiBr
  AND (@Datum_Od IS NULL OR s.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR s.Datum_Dok < date(@Datum_Do, '+1 day'))
ORDER BY s.Datum_Dok, s.DokID;
