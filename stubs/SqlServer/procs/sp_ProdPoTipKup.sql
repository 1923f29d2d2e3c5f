-- Stand-in for SQL Server: procedure sp_ProdPoTipKup (a-plan_real_period, the "Nedelen" tab with "Po
-- tip na kupuvac", IzvPlan.PlanMesProd with PoTipKup): the week's sales by channel: the outgoing
-- items (Stavr VlIzl 'I') of the units @KoiOE (one code or a list; none: all) from @Datum_Od to
-- @Datum_Do, one row a client type (Komint.TipKup; @TipKup only that one) and article, with the
-- quantity and value, and the article's monthly plan @ImePlan of unit @Sifra_OEPlan (PlanAzSta,
-- the month of @Datum_Od) as the whole channel total's reference (PlanKolic, on each row of the
-- article); filters of article range, group, subgroup, brand (sifra_drg) and client. @Podred: S by
-- code, A by name, P by the sales.
SELECT COALESCE(k.TipKup, '') AS TipKup, s.Sifra_Art, a.ImeArt, a.EdMera, SUM(s.Kolic) AS Kolic, SUM(s.Kolic * s.Cena) AS Vrednost,
       COALESCE((SELECT SUM(p.Kolic) FROM PlanAzSta p WHERE p.Sifra_OE = @Sifra_OEPlan AND p.ImePlan = @ImePlan AND p.PlanGodMes = 'M'
                   AND p.Sifra_Art = s.Sifra_Art AND printf('%04d-%02d-01', p.Godina, p.Mesec) = date(@Datum_Od, 'start of month')), 0) AS PlanKolic
FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.sifra_podg
LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
WHERE s.VlIzl = 'I' AND date(s.Datum_Dok) >= date(@Datum_Od) AND date(s.Datum_Dok) <= date(@Datum_Do)
  AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Komint IS NULL OR s.Sifra_Kup = @Komint) AND (@TipKup IS NULL OR k.TipKup = @TipKup)
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.sifra_podg = @Sifra_Podg)
  AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
GROUP BY COALESCE(k.TipKup, ''), s.Sifra_Art, a.ImeArt, a.EdMera
ORDER BY 1, CASE @Podred WHEN 'A' THEN a.ImeArt WHEN 'P' THEN -SUM(s.Kolic * s.Cena) ELSE s.Sifra_Art END, s.Sifra_Art;
