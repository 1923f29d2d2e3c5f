-- Stand-in for SQL Server: procedure sp_PlanVoPeriod (a-plan_real_period, the "Nedelen" tab,
-- IzvPlan.PlanMesProd with Nedelen): the week's sales against the plan: the monthly plan @ImePlan
-- of unit @Sifra_OEPlan (PlanAzSta, the month of @Datum_Od) spread over the week (its quantity times
-- the week's days over the month's), and the outgoing items (Stavr VlIzl 'I') of the units @KoiOE
-- (one code or a list; none: all) from @Datum_Od to @Datum_Do, one column a day (Den1 .. Den7),
-- one row an article; filters of article range, group, subgroup, brand (sifra_drg) and client.
-- @Podred: S by code, A by name, P by the sales.
SELECT x.Sifra_Art, a.ImeArt, a.EdMera,
       ROUND(SUM(x.PlanKol), 2) AS PlanKolic,
       SUM(CASE WHEN x.Den = 1 THEN x.RealKol ELSE 0 END) AS Den1, SUM(CASE WHEN x.Den = 2 THEN x.RealKol ELSE 0 END) AS Den2,
       SUM(CASE WHEN x.Den = 3 THEN x.RealKol ELSE 0 END) AS Den3, SUM(CASE WHEN x.Den = 4 THEN x.RealKol ELSE 0 END) AS Den4,
       SUM(CASE WHEN x.Den = 5 THEN x.RealKol ELSE 0 END) AS Den5, SUM(CASE WHEN x.Den = 6 THEN x.RealKol ELSE 0 END) AS Den6,
       SUM(CASE WHEN x.Den = 7 THEN x.RealKol ELSE 0 END) AS Den7,
       SUM(x.RealKol) AS RealKolic, SUM(x.RealVred) AS RealVrednost, ROUND(SUM(x.RealKol) - SUM(x.PlanKol), 2) AS Razlika,
       CASE WHEN SUM(x.PlanKol) <> 0 THEN ROUND(SUM(x.RealKol) * 100.0 / SUM(x.PlanKol), 2) ELSE 0 END AS Proc
FROM (SELECT p.Sifra_Art,
             p.Kolic * (julianday(date(@Datum_Do)) - julianday(date(@Datum_Od)) + 1)
                 / CAST(strftime('%d', date(@Datum_Od, 'start of month', '+1 month', '-1 day')) AS REAL) AS PlanKol,
             0 AS Den, 0 AS RealKol, 0 AS RealVred
      FROM PlanAzSta p
      WHERE p.Sifra_OE = @Sifra_OEPlan AND p.ImePlan = @ImePlan AND p.PlanGodMes = 'M'
        AND printf('%04d-%02d-01', p.Godina, p.Mesec) = date(@Datum_Od, 'start of month')
      UNION ALL
      SELECT s.Sifra_Art, 0, CAST(julianday(date(s.Datum_Dok)) - julianday(date(@Datum_Od)) AS INT) + 1, s.Kolic, s.Kolic * s.Cena
      FROM Stavr s
      WHERE s.VlIzl = 'I' AND date(s.Datum_Dok) >= date(@Datum_Od) AND date(s.Datum_Dok) <= date(@Datum_Do)
        AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
        AND (@Komint IS NULL OR s.Sifra_Kup = @Komint)) x
JOIN KatArt a ON a.Sifra_Art = x.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.sifra_podg
WHERE (@Sifra_Art_Od IS NULL OR x.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR x.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.sifra_podg = @Sifra_Podg)
  AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
GROUP BY x.Sifra_Art, a.ImeArt, a.EdMera
ORDER BY CASE @Podred WHEN 'A' THEN a.ImeArt WHEN 'P' THEN -SUM(x.RealKol) ELSE x.Sifra_Art END, x.Sifra_Art;
