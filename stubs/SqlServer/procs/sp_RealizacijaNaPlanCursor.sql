-- Stand-in for SQL Server: procedure sp_RealizacijaNaPlanCursor, the general plans against what
-- was sold (a-izv-plan-real, and a-pregl-plan-real's review of the plans; IzvMater.IzvPlanRealiz):
-- for each plan, month and article in the chosen plan and article ranges (and months inside
-- @Datum_Od..@Datum_Do when given), the planned quantity and value and the outgoing items (VlIzl
-- 'I') of the plan's unit in that month, with the share realised.
SELECT p.Sifra_Plan, g.ImePlan, g.Sifra_Oe, p.Godina, p.Mesec, p.Sif_PodelArt, a.ImeArt, p.Kolic AS PlanKolic,
       p.Vrednost AS PlanVrednost, IFNULL(r.Kolic, 0) AS RealKolic, IFNULL(r.Vrednost, 0) AS RealVrednost,
       CASE WHEN p.Kolic <> 0 THEN ROUND(IFNULL(r.Kolic, 0) * 100.0 / p.Kolic, 2) ELSE 0 END AS ProcKolic,
       CASE WHEN p.Vrednost <> 0 THEN ROUND(IFNULL(r.Vrednost, 0) * 100.0 / p.Vrednost, 2) ELSE 0 END AS ProcVrednost
FROM PlanGenerStavki p JOIN PlanGener g ON g.Sifra_Plan = p.Sifra_Plan
LEFT JOIN KatArt a ON a.Sifra_Art = p.Sif_PodelArt
LEFT JOIN (SELECT s.Sifra_OE, s.Sifra_Art, CAST(strftime('%Y', s.Datum_Dok) AS INT) AS God, CAST(strftime('%m', s.Datum_Dok) AS INT) AS Mes,
                  SUM(s.Kolic) AS Kolic, SUM(s.Kolic * s.Cena) AS Vrednost
           FROM Stavr s WHERE s.VlIzl = 'I'
           GROUP BY s.Sifra_OE, s.Sifra_Art, God, Mes) r
       ON r.Sifra_Art = p.Sif_PodelArt AND r.God = p.Godina AND r.Mes = p.Mesec AND (g.Sifra_Oe IS NULL OR r.Sifra_OE = g.Sifra_Oe)
WHERE (@Sifra_Plan_Od IS NULL OR p.Sifra_Plan >= CAST(@Sifra_Plan_Od AS INT))
  AND (@Sifra_Plan_Do IS NULL OR p.Sifra_Plan <= CAST(@Sifra_Plan_Do AS INT))
  AND (@Sifra_Art_Od IS NULL OR p.Sif_PodelArt >= @Sifra_Art_Od)
  AND (@Sifra_Art_Do IS NULL OR p.Sif_PodelArt <= @Sifra_Art_Do)
  AND (@Datum_Od IS NULL OR printf('%04d-%02d-01', p.Godina, p.Mesec) >= date(@Datum_Od, 'start of month'))
  AND (@Datum_Do IS NULL OR printf('%04d-%02d-01', p.Godina, p.Mesec) <= date(@Datum_Do))
ORDER BY p.Sifra_Plan, p.Godina, p.Mesec, p.Sif_PodelArt;
