-- Stand-in for SQL Server: procedure sp_DuploVneseni_SeriskiBr (IzvMater.ArtSoSerBr.vb PromArtSoSerBr; a-promart
-- with Konfig SerBrDali D, "So ser br" and "Dupli ser br" ticked): the serial numbers entered twice,
-- the output items (Stavr, direction I) of an article whose serial number (KontrSer) other output
-- items of that article also carry, with the same filters as sp_ProdazbaNaKarticki (dates, unit or
-- the list @Koi_OE, article range, partner, serial number range): each with its document and partner
-- and how many times the number was sold.
WITH f AS (
    SELECT s.* FROM Stavr s
    WHERE s.VlIzl = 'I' AND IFNULL(s.KontrSer, '') <> ''
      AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || REPLACE(@Koi_OE, ' ', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
      AND (@Datum_Od IS NULL OR s.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR s.Datum_Dok < date(@Datum_Do, '+1 day'))
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
      AND (@SeriskiBrOd IS NULL OR s.KontrSer >= @SeriskiBrOd) AND (@SeriskiBrDo IS NULL OR s.KontrSer <= @SeriskiBrDo)),
d AS (SELECT Sifra_Art, KontrSer, COUNT(*) AS Pati FROM Stavr WHERE VlIzl = 'I' AND IFNULL(KontrSer, '') <> ''
      GROUP BY Sifra_Art, KontrSer HAVING COUNT(*) > 1)
SELECT f.Sifra_Art, a.ImeArt, f.KontrSer AS SeriskiBr, d.Pati, f.Datum_Dok, f.Sifra_OE, f.Sifra_Dok, f.Broj_Dok,
       f.Sifra_Kup, k.ImeKup, f.Kolic
FROM f JOIN d ON d.Sifra_Art = f.Sifra_Art AND d.KontrSer = f.KontrSer
JOIN KatArt a ON a.Sifra_Art = f.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = f.Sifra_Kup
ORDER BY f.Sifra_Art, f.KontrSer, f.Datum_Dok;
