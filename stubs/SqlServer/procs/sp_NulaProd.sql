-- Stand-in for SQL Server: procedure sp_NulaProd (IzvKomerc.ABC "nulaprod", a-nulaprod): the
-- articles with stock at @Datum_do that nothing took out of the units (document items VlIzl I)
-- from @Datum_od to @Datum_do, with the last day one went out before, filtered by unit, subgroup,
-- group, supplier (@Kto, KatArt.Kto), brand and article range (each KF_ flag 'D' excludes instead),
-- valued at the price @KojaCena names (N catalog, D purchase, M retail, G, S, C contract), the
-- catalog and purchase prices with VAT when @SoDanok is 'D'.
SELECT k.Sifra_Art AS Sifra_Art, k.ImeArt AS ImeArt, k.EdMera AS EdMera, k.Sifra_Podg AS Sifra_Podg, p.Ime_Podg,
       SUM(CASE s.VlIzl WHEN 'V' THEN s.Kolic ELSE -s.Kolic END) AS Zaliha,
       ROUND(CASE @KojaCena WHEN 'D' THEN k.Nabavna WHEN 'M' THEN k.MalCena WHEN 'G' THEN k.GotCena
                 WHEN 'S' THEN k.SpeCena WHEN 'C' THEN k.DogCena ELSE k.Cena END
             * CASE WHEN @SoDanok = 'D' AND COALESCE(@KojaCena, 'N') IN ('N', 'D') THEN 1 + COALESCE(t.ProcOsn, 0) / 100.0 ELSE 1 END, 2) AS Cena,
       ROUND(SUM(CASE s.VlIzl WHEN 'V' THEN s.Kolic ELSE -s.Kolic END)
             * CASE @KojaCena WHEN 'D' THEN k.Nabavna WHEN 'M' THEN k.MalCena WHEN 'G' THEN k.GotCena
                 WHEN 'S' THEN k.SpeCena WHEN 'C' THEN k.DogCena ELSE k.Cena END
             * CASE WHEN @SoDanok = 'D' AND COALESCE(@KojaCena, 'N') IN ('N', 'D') THEN 1 + COALESCE(t.ProcOsn, 0) / 100.0 ELSE 1 END, 2) AS Vrednost,
       MAX(CASE WHEN s.VlIzl = 'I' THEN date(s.Datum_Dok) END) AS PoslIzlez
FROM KatArt k
JOIN Stavr s ON s.Sifra_Art = k.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
WHERE (@Sifra_OE IS NULL OR (s.Sifra_OE = @Sifra_OE) <> (@KF_OE = 'D'))
  AND (@Datum_do IS NULL OR date(s.Datum_Dok) <= date(@Datum_do))
  AND (@Sifra_Podg IS NULL OR (k.Sifra_Podg = @Sifra_Podg) <> (@KF_Podg = 'D'))
  AND (@Sifra_Gr IS NULL OR (p.Sifra_Gr = @Sifra_Gr) <> (@KF_Gr = 'D'))
  AND (@Kto IS NULL OR (k.Kto = @Kto) <> (@KF_Kto = 'D'))
  AND (@Sifra_Brand IS NULL OR (k.Sifra_drg = @Sifra_Brand) <> (@KF_Brand = 'D'))
  AND (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do)
GROUP BY k.Sifra_Art
HAVING SUM(CASE s.VlIzl WHEN 'V' THEN s.Kolic ELSE -s.Kolic END) <> 0
   AND SUM(CASE WHEN s.VlIzl = 'I' AND (@Datum_od IS NULL OR date(s.Datum_Dok) >= date(@Datum_od)) THEN 1 ELSE 0 END) = 0
ORDER BY k.Sifra_Art;
