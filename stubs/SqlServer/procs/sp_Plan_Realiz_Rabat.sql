-- Stand-in for SQL Server: procedure sp_Plan_Realiz_Rabat, the monthly article plans of a year
-- against the sales in a period, with the discount given (a-planrabat, IzvPlan.PreglPlanRabat):
-- per article, the planned quantity of the period's months (plan @ImePlan, or every plan) and the
-- outgoing items (VlIzl 'I') of the period, their value and discount (@SoDanok 'D' with tax).
-- Units (@Sifra_Oe), groups and subgroups are lists ('' or NULL for all).
-- @Kto and @Sifra_Brand always come empty: PodgPlanRabat sends no supplier and places no brand list.
SELECT z.Sifra_Art, a.ImeArt, a.EdMera, SUM(z.PlanKol) AS PlanKol, SUM(z.RealKol) AS RealKol, SUM(z.RealVred) AS RealVred,
       SUM(z.Rabat) AS Rabat,
       CASE WHEN SUM(z.PlanKol) <> 0 THEN ROUND(SUM(z.RealKol) * 100.0 / SUM(z.PlanKol), 2) ELSE 0 END AS ProcReal
FROM (SELECT p.Sifra_Art, p.Sifra_OE, p.Kolic AS PlanKol, 0 AS RealKol, 0 AS RealVred, 0 AS Rabat
      FROM PlanAzSta p
      WHERE p.PlanGodMes = 'M' AND p.Godina = @Godina AND (@ImePlan IS NULL OR p.ImePlan = @ImePlan)
        AND printf('%04d-%02d-01', p.Godina, p.Mesec) BETWEEN date(@Datum_Od, 'start of month') AND date(@Datum_Do)
      UNION ALL
      SELECT s.Sifra_Art, s.Sifra_OE, 0, s.Kolic,
             s.Kolic * s.Cena * (1 - IFNULL(s.Uces, 0) / 100.0) * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END,
             s.Kolic * s.Cena * IFNULL(s.Uces, 0) / 100.0 * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END
      FROM Stavr s WHERE s.VlIzl = 'I' AND s.Datum_Dok >= date(@Datum_Od) AND s.Datum_Dok < date(@Datum_Do, '+1 day')) z
LEFT JOIN KatArt a ON a.Sifra_Art = z.Sifra_Art LEFT JOIN Podgrupi pg ON pg.Sifra_Podg = a.Sifra_Podg
WHERE (IFNULL(@Sifra_Oe, '') = '' OR ',' || REPLACE(REPLACE(@Sifra_Oe, ' ', ''), '''', '') || ',' LIKE '%,' || z.Sifra_OE || ',%')
  AND (@Sifra_Podg IS NULL OR ',' || REPLACE(REPLACE(@Sifra_Podg, ' ', ''), '''', '') || ',' LIKE '%,' || a.Sifra_Podg || ',%')
  AND (@Sifra_Gr IS NULL OR ',' || REPLACE(REPLACE(@Sifra_Gr, ' ', ''), '''', '') || ',' LIKE '%,' || pg.Sifra_Gr || ',%')
  AND (@Sifra_Art_Od IS NULL OR z.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR z.Sifra_Art <= @Sifra_Art_Do)
GROUP BY z.Sifra_Art, a.ImeArt, a.EdMera
ORDER BY z.Sifra_Art;
