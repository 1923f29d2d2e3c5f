-- Stand-in for SQL Server: procedure sp_Sporedba_Proiz_Narac (a-spor_pvo_narac, IzvPlan.SporPvoNarac):
-- by article, what the units (@KoiOE a list "95, 96") had ordered for delivery in the period (order
-- items, Naraceno) against what they sent out on goods documents of the period (Izvrseno: the types
-- listed in @TipDokProd, otherwise every outgoing goods document) and the difference (Razlika).
-- Of the articles of the range, subgroup, group, location and brand (@Sifra_Brand, KatArt.Sifra_drg).
WITH Kol AS (
    SELECT s.Sifra_Art, s.Kolic AS Naraceno, 0 AS Izvrseno
    FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID
    WHERE (@KoiOE IS NULL OR instr(',' || replace(@KoiOE, ' ', '') || ',', ',' || n.Sifra_oe || ',') > 0)
      AND (@Datum_Od IS NULL OR date(IFNULL(n.Dat_Isporaka, n.Dat_Ocek)) >= date(@Datum_Od))
      AND (@Datum_Do IS NULL OR date(IFNULL(n.Dat_Isporaka, n.Dat_Ocek)) <= date(@Datum_Do))
    UNION ALL
    SELECT s.Sifra_Art, 0, s.Kolic
    FROM Stavr s JOIN TipDok t ON t.Sifra_dok = s.Sifra_Dok
    WHERE (@KoiOE IS NULL OR instr(',' || replace(@KoiOE, ' ', '') || ',', ',' || s.Sifra_OE || ',') > 0)
      AND (CASE WHEN @TipDokProd IS NULL THEN t.Vl_Izl = 'I' AND t.DaliMater = 'D'
                ELSE instr(',' || replace(@TipDokProd, ' ', '') || ',', ',' || s.Sifra_Dok || ',') > 0 END)
      AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do)))
SELECT c.Sifra_Art, a.ImeArt, a.EdMera, SUM(c.Naraceno) AS Naraceno, SUM(c.Izvrseno) AS Izvrseno,
       SUM(c.Izvrseno) - SUM(c.Naraceno) AS Razlika
FROM Kol c
JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art
LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
WHERE (@Sifra_Art_Od IS NULL OR c.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR c.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr)
  AND (@Lokacija IS NULL OR CAST(a.Lokacija AS TEXT) = CAST(@Lokacija AS TEXT))
  AND (@Sifra_Brand IS NULL OR a.Sifra_drg = @Sifra_Brand)
GROUP BY c.Sifra_Art
ORDER BY CASE WHEN @Podred = 'A' THEN a.ImeArt ELSE c.Sifra_Art END;
