-- Stand-in for SQL Server: procedure sp_PromCenaProc (ObrPromCenaProc): the prices of the articles
-- chosen by subgroup, group, supplier (KatArt.Kto) or code range raised (or lowered) by @Procent
-- percent, rounded to two decimals, in the unit @Sifra_OE and the units of the unit group @Sif_GrOrg
-- (SGrOrg), each from its current price there (its price change saved last, else KatArt.Cena); kept as
-- one price change of type 902 (RazlCeni) a unit with the stock each applies to there, as sp_902
-- keeps a single one, and holding for that unit only.
INSERT INTO RazlCeni (Sifra_OE, Sifra_Razl, Broj_Razl, Datum_Razl, Sifra_Art, Kolic, PocetnaCena, KrajnaCena)
SELECT u.Sifra_OE, '902',
       (SELECT IFNULL(MAX(Broj_Razl), 0) + 1 FROM RazlCeni WHERE Sifra_OE = u.Sifra_OE AND Sifra_Razl = '902'),
       @Datum, k.Sifra_Art,
       (SELECT IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END), 0) FROM Stavr s
        WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = u.Sifra_OE),
       COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = u.Sifra_OE AND r.Sifra_Art = k.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), k.Cena),
       ROUND(COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = u.Sifra_OE AND r.Sifra_Art = k.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), k.Cena) * (1 + @Procent / 100.0), 2)
FROM KatArt k LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
JOIN (SELECT CAST(@Sifra_OE AS INTEGER) AS Sifra_OE WHERE @Sifra_OE IS NOT NULL
      UNION SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Sif_GrOrg) u
WHERE (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od)
  AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do);
