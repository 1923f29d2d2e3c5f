-- Stand-in for SQL Server: procedure sp_kontrolen_vr, the control review of the warehouse (a-promart
-- "Kont preg", IzvMater.KontPreg): per article the items (Stavr) of unit @Sifra_OE (or of the unit
-- group @KoiOE) dated @Datum_Dok_Od to @Datum_Dok_Do (open ends when null), of the document types
-- listed in @TipDok and client @Sifra_Kup when given: quantities in, out and on stock, the booked
-- value (items at their prices: in VrVlez, out VrIzlez, Saldo the difference), the price the stock
-- is checked at (@CenaOdLanvenex 'D' or 'S': the unit's current one, its price change saved last (RazlCeni), else KatArt.Cena; 'N': the article's last
-- item price in the unit), the stock's value at it (VrZaliha) and the difference (Razlika = Saldo -
-- VrZaliha); prices and values with the item's tax when @SoDDV is 'D'. The article range, group,
-- subgroup, location and brand (@Sifra_Drg) filter the articles; @SamoRazliki 'D' keeps only
-- articles with a difference. @Datum_Nal_Od/Do (journal dates) have no column here to filter on.
SELECT * FROM (
  SELECT x.Sifra_Art, x.ImeArt, x.EdMera, x.Vlez, x.Izlez, x.Vlez - x.Izlez AS Zaliha,
         ROUND(x.VrVlez, 2) AS VrVlez, ROUND(x.VrIzlez, 2) AS VrIzlez, ROUND(x.VrVlez - x.VrIzlez, 2) AS Saldo,
         ROUND(x.Cena, 4) AS Cena, ROUND((x.Vlez - x.Izlez) * x.Cena, 2) AS VrZaliha,
         ROUND(x.VrVlez - x.VrIzlez - (x.Vlez - x.Izlez) * x.Cena, 2) AS Razlika
  FROM (SELECT s.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera,
               SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez,
               SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez,
               SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic * s.Cena * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END ELSE 0 END) AS VrVlez,
               SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic * s.Cena * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END ELSE 0 END) AS VrIzlez,
               CASE WHEN IFNULL(@CenaOdLanvenex, 'D') IN ('D', 'S') THEN COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = s.Sifra_OE AND r.Sifra_Art = s.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), a.Cena, 0)
                    ELSE (SELECT s2.Cena FROM Stavr s2 WHERE s2.Sifra_Art = s.Sifra_Art AND (@Sifra_OE IS NULL OR s2.Sifra_OE = @Sifra_OE) ORDER BY s2.Datum_Dok DESC, s2.DokID DESC LIMIT 1) END
               * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0 ELSE 1 END AS Cena
        FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
             LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
        WHERE (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
          AND (@Datum_Dok_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Dok_Do))
          AND (@TipDok IS NULL OR ',' || REPLACE(@TipDok, '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
          AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
          AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
          AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
          AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Sifra_Drg IS NULL OR a.Sifra_Drg = @Sifra_Drg)
        GROUP BY s.Sifra_Art) x
) y
WHERE IFNULL(@SamoRazliki, 'N') <> 'D' OR Razlika <> 0
ORDER BY Sifra_Art;
