-- Stand-in for SQL Server: procedure sp_kontrolen_kol, the control review of the warehouse by quantity
-- (a-promart "Kont preg" with "Samo kolic", IzvMater.KontPreg): per article the stock that the
-- documents' items (Stavr) give and the stock that the warehouse items (MagStavr, issues, VlIzl
-- I, counted out) give in unit @Sifra_OE (or the unit group @KoiOE) dated @Datum_Dok_Od to
-- @Datum_Dok_Do (open ends when null; MagStavr by its document's date), and their difference
-- (Razlika); the document types listed in @TipDok, client @Sifra_Kup, the article range, group,
-- subgroup, location and brand (@Sifra_Drg) filter; @SamoRazliki 'D' keeps only articles with a
-- difference.
SELECT * FROM (
  SELECT a.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera, IFNULL(d.Vlez, 0) AS Vlez, IFNULL(d.Izlez, 0) AS Izlez,
         IFNULL(d.Vlez, 0) - IFNULL(d.Izlez, 0) AS Zaliha, IFNULL(m.Kolic, 0) AS MagZaliha,
         IFNULL(d.Vlez, 0) - IFNULL(d.Izlez, 0) - IFNULL(m.Kolic, 0) AS Razlika
  FROM KatArt a
  LEFT JOIN (SELECT s.Sifra_Art, SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez, SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez
             FROM Stavr s
             WHERE (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
               AND (@Datum_Dok_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Dok_Do))
               AND (@TipDok IS NULL OR ',' || REPLACE(@TipDok, '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
               AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
             GROUP BY s.Sifra_Art) d ON d.Sifra_Art = a.Sifra_Art
  LEFT JOIN (SELECT ms.Sifra_Art, SUM(CASE WHEN ms.VlIzl = 'I' THEN -ms.Kolic ELSE ms.Kolic END) AS Kolic
             FROM MagStavr ms LEFT JOIN Dokr dk ON dk.DokrID = ms.DokrID
             WHERE (@Sifra_OE IS NULL OR ms.Sifra_Oe = @Sifra_OE) AND (@KoiOE IS NULL OR ms.Sifra_Oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
               AND (@Datum_Dok_Od IS NULL OR date(dk.Datum_dok) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(dk.Datum_dok) <= date(@Datum_Dok_Do))
               AND (@TipDok IS NULL OR ',' || REPLACE(@TipDok, '''', '') || ',' LIKE '%,' || dk.Sifra_dok || ',%')
               AND (@Sifra_Kup IS NULL OR dk.Sifra_Kup = @Sifra_Kup)
             GROUP BY ms.Sifra_Art) m ON m.Sifra_Art = a.Sifra_Art
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
  WHERE (d.Sifra_Art IS NOT NULL OR m.Sifra_Art IS NOT NULL)
    AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
    AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
    AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Sifra_Drg IS NULL OR a.Sifra_Drg = @Sifra_Drg)
) y
WHERE IFNULL(@SamoRazliki, 'N') <> 'D' OR Razlika <> 0
ORDER BY Sifra_Art;
