-- Stand-in for SQL Server: procedure sp_OdjavaNaSerBr (IzvMater.KarticaArtSostAmb.vb KartArtSerBr: the subreport
-- under a-kartart's serial-number card): the sign-off of serial number @SeriskiBr of article
-- @Sifra_Art, the outputs (Stavr items of direction I) carrying it between the optional dates: to
-- which partner, on which document, how many, at what price.
SELECT s.Datum_Dok, s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok, s.Sifra_Kup, k.ImeKup, k.SMesto, s.KontrSer AS SeriskiBr,
       s.Kolic, s.Cena, ROUND(s.Kolic * s.Cena, 2) AS Iznos
FROM Stavr s LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
WHERE s.Sifra_Art = @Sifra_Art AND s.KontrSer = @SeriskiBr AND s.VlIzl = 'I'
  AND (@Datum_Od IS NULL OR s.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR s.Datum_Dok < date(@Datum_Do, '+1 day'))
ORDER BY s.Datum_Dok, s.DokID;
