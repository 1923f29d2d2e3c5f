-- Stand-in for SQL Server: procedure sp_Sporedba_Magacinsko_Materijalno_WHM (a-mag_sporedba when Konfig
-- has the new warehouse system, TekParam.WHMNov10, and the unit is not an old-system one;
-- IzvWHM.SporMagMater): the material documents of unit @Sifra_Oe_Mat (all units when NULL) against
-- the warehouse items their unit @Sifra_Oe_Whm keeps (MagStavr.Sifra_Oe_WHM, or the item's unit):
-- the quantity of each document (by article when @PoArt = 'D') in its items (Stavr, signed by
-- VlIzl) and in the warehouse items (MagStavr, signed by VlIzl), and the difference; @SamoRazliki 'D' only
-- where they differ. @TipDok is a list of document types. Sifra_Oe is the row's material unit (the
-- grid's row opens the comparison options by it).
SELECT d.Sifra_oe AS Sifra_Oe, @Sifra_Oe_Whm AS Sifra_Oe_Whm, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok,
       d.Datum_dok AS Datum_Dok, d.VlIzl,
       CASE WHEN @PoArt = 'D' THEN s.Sifra_Art ELSE '' END AS Sifra_Art,
       CASE WHEN @PoArt = 'D' THEN MAX(a.ImeArt) ELSE '' END AS ImeArt,
       SUM(s.KolMat) AS KolMat, SUM(s.KolMag) AS KolMag, SUM(s.KolMat) - SUM(s.KolMag) AS Razlika
FROM Dokr d JOIN (
    SELECT DokrID, Sifra_Art, CASE WHEN VlIzl = 'I' THEN -Kolic ELSE Kolic END AS KolMat, 0 AS KolMag FROM Stavr
    UNION ALL SELECT DokrID, Sifra_Art, 0, CASE WHEN VlIzl = 'I' THEN -Kolic ELSE Kolic END FROM MagStavr
    WHERE @Sifra_Oe_Whm IS NULL OR COALESCE(Sifra_Oe_WHM, Sifra_Oe) = @Sifra_Oe_Whm) s ON s.DokrID = d.DokrID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE (@Sifra_Oe_Mat IS NULL OR d.Sifra_oe = @Sifra_Oe_Mat) AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art)
  AND (@TipDok IS NULL OR ',' || REPLACE(REPLACE(@TipDok, ' ', ''), '''', '') || ',' LIKE '%,' || d.Sifra_dok || ',%')
  AND (@Broj_Dok IS NULL OR d.Broj_dok = @Broj_Dok)
  AND (@Datum_Od IS NULL OR d.Datum_dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR d.Datum_dok < date(@Datum_Do, '+1 day'))
GROUP BY d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, d.Datum_dok, d.VlIzl, CASE WHEN @PoArt = 'D' THEN s.Sifra_Art ELSE '' END
HAVING @SamoRazliki <> 'D' OR SUM(s.KolMat) <> SUM(s.KolMag)
ORDER BY d.Datum_dok, d.Sifra_dok, d.Broj_dok, 7;
