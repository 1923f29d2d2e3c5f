-- Stand-in for SQL Server: procedure sp_Nalog_Proizvodstvo (a-plan_pvo, IzvPlan.NalogPvo): the
-- production order for a day by article: the buyers' standing weekly quantities of the day of the
-- week (@Den 1 Monday ... 7 Sunday, PlanPer: PoPlan) and the order items due for delivery on @Datum
-- that were entered in the window @Datum_Vnes1..@Datum_Vnes2 (PoNarac); @DirDistr the buyers of
-- direct distribution or not (Komint.DirDistr), @Lokacija the articles of a production location,
-- @Sifra_Gr those of a group (their subgroup's, Podgrupi.Sifra_Gr).
WITH Kol AS (
    SELECT p.Sifra_Art, CASE @Den WHEN 1 THEN p.Den1 WHEN 2 THEN p.Den2 WHEN 3 THEN p.Den3 WHEN 4 THEN p.Den4 WHEN 5 THEN p.Den5
                                  WHEN 6 THEN p.Den6 ELSE p.Den7 END AS PoPlan, 0 AS PoNarac
    FROM PlanPer p LEFT JOIN Komint k ON k.Sifra_Kup = p.Sifra_Kup
    WHERE @DirDistr IS NULL OR IFNULL(k.DirDistr, 'N') = @DirDistr
    UNION ALL
    SELECT s.Sifra_Art, 0, s.Kolic
    FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
    WHERE @Datum IS NOT NULL AND date(IFNULL(n.Dat_Isporaka, n.Dat_Ocek)) = date(@Datum)
      AND (@Datum_Vnes1 IS NULL OR n.Datum_Vnes >= @Datum_Vnes1) AND (@Datum_Vnes2 IS NULL OR n.Datum_Vnes <= @Datum_Vnes2)
      AND (@DirDistr IS NULL OR IFNULL(k.DirDistr, 'N') = @DirDistr))
SELECT c.Sifra_Art, a.ImeArt, a.EdMera, SUM(c.PoPlan) AS PoPlan, SUM(c.PoNarac) AS PoNarac, SUM(c.PoPlan + c.PoNarac) AS Kolic
FROM Kol c LEFT JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art
WHERE (@Lokacija IS NULL OR CAST(a.Lokacija AS TEXT) = CAST(@Lokacija AS TEXT))
  AND (@Sifra_Gr IS NULL OR a.Sifra_Podg IN (SELECT Sifra_Podg FROM Podgrupi WHERE Sifra_Gr = @Sifra_Gr))
GROUP BY c.Sifra_Art
HAVING SUM(c.PoPlan + c.PoNarac) <> 0
ORDER BY c.Sifra_Art;
