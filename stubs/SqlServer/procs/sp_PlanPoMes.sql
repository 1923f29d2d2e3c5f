-- Stand-in for SQL Server: procedure sp_PlanPoMes, the plan against the sales by periods
-- (a-plan_real_period, IzvPlan.PlanMesProd): the monthly plan @ImePlan of unit @Sifra_OEPlan
-- (PlanAzSta, the months from @Datum_Od to @Datum_Do) and the outgoing items (Stavr VlIzl 'I') of
-- the units @KoiOE (one code or a list; none: all) in that range, cut into @BrPeriodi periods of
-- @Period days from @Datum_Od (the last one runs to @Datum_Do), one row an article; filters of
-- article range, group, subgroup, brand (sifra_drg) and client. @RazbijSostav 'D' counts a sold
-- article that has a bill of material (Sostav) as its materials (quantity per Za_Kolku pieces, the
-- value shared by their quantities); @Prikazi 'B' (the brand quantity) gives the planned and sold
-- quantities in brand units (KatArt kolkudrg a piece), otherwise the items' own. @Podred: S by
-- code, A by name, P by the sales.
SELECT x.Sifra_Art, a.ImeArt, a.EdMera,
       SUM(x.PlanKol) * m.Koef AS PlanKolic,
       SUM(CASE WHEN x.Per = 1 THEN x.RealKol ELSE 0 END) * m.Koef AS Per1, SUM(CASE WHEN x.Per = 2 THEN x.RealKol ELSE 0 END) * m.Koef AS Per2,
       SUM(CASE WHEN x.Per = 3 THEN x.RealKol ELSE 0 END) * m.Koef AS Per3, SUM(CASE WHEN x.Per = 4 THEN x.RealKol ELSE 0 END) * m.Koef AS Per4,
       SUM(CASE WHEN x.Per = 5 THEN x.RealKol ELSE 0 END) * m.Koef AS Per5,
       SUM(x.RealKol) * m.Koef AS RealKolic, SUM(x.RealVred) AS RealVrednost, (SUM(x.RealKol) - SUM(x.PlanKol)) * m.Koef AS Razlika,
       CASE WHEN SUM(x.PlanKol) <> 0 THEN ROUND(SUM(x.RealKol) * 100.0 / SUM(x.PlanKol), 2) ELSE 0 END AS Proc
FROM (SELECT p.Sifra_Art, p.Kolic AS PlanKol, 0 AS Per, 0 AS RealKol, 0 AS RealVred
      FROM PlanAzSta p
      WHERE p.Sifra_OE = @Sifra_OEPlan AND p.ImePlan = @ImePlan AND p.PlanGodMes = 'M'
        AND printf('%04d-%02d-01', p.Godina, p.Mesec) >= date(@Datum_Od, 'start of month')
        AND printf('%04d-%02d-01', p.Godina, p.Mesec) <= date(@Datum_Do)
      UNION ALL
      SELECT COALESCE(c.Sifra_Sur, s.Sifra_Art), 0,
             MIN(CAST((julianday(date(s.Datum_Dok)) - julianday(date(@Datum_Od))) AS INT) / @Period + 1, @BrPeriodi),
             s.Kolic * COALESCE(c.Ima_Kolic / IFNULL(NULLIF(c.Za_Kolku, 0), 1), 1),
             s.Kolic * s.Cena * COALESCE(c.Ima_Kolic / NULLIF(c.Vkupno, 0), 1)
      FROM Stavr s
      LEFT JOIN (SELECT c0.Sifra_Art, c0.Sifra_Sur, c0.Ima_Kolic, c0.Za_Kolku,
                        (SELECT SUM(c1.Ima_Kolic) FROM Sostav c1 WHERE c1.Sifra_Art = c0.Sifra_Art) AS Vkupno
                 FROM Sostav c0) c ON IFNULL(@RazbijSostav, 'N') = 'D' AND c.Sifra_Art = s.Sifra_Art
      WHERE s.VlIzl = 'I' AND date(s.Datum_Dok) >= date(@Datum_Od) AND date(s.Datum_Dok) <= date(@Datum_Do)
        AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
        AND (@Komint IS NULL OR s.Sifra_Kup = @Komint)) x
JOIN KatArt a ON a.Sifra_Art = x.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.sifra_podg
JOIN (SELECT a0.Sifra_Art, CASE WHEN @Prikazi = 'B' THEN IFNULL(a0.kolkudrg, 0) ELSE 1 END AS Koef FROM KatArt a0) m ON m.Sifra_Art = x.Sifra_Art
WHERE (@Sifra_Art_Od IS NULL OR x.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR x.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.sifra_podg = @Sifra_Podg)
  AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
GROUP BY x.Sifra_Art, a.ImeArt, a.EdMera
ORDER BY CASE @Podred WHEN 'A' THEN a.ImeArt WHEN 'P' THEN -SUM(x.RealKol) * m.Koef ELSE x.Sifra_Art END, x.Sifra_Art;
