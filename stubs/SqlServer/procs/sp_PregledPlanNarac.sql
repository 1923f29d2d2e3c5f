-- Stand-in for SQL Server: procedure sp_PregledPlanNarac (a-pregl_nednar, IzvPlan.PrNedNarac): the
-- standing weekly orders (PlanPer) of a buyer and outlet or all, for a range of articles, a subgroup
-- (@Sifra_Podg), a group (its subgroups' Sifra_Gr) or a production location: each day's quantity
-- (Den1 Monday ... Den7 Sunday) and the week's sum.
SELECT p.Sifra_Kup, k.ImeKup, p.Sifra_Obj, p.Sifra_Art, a.ImeArt, a.EdMera,
       p.Den1, p.Den2, p.Den3, p.Den4, p.Den5, p.Den6, p.Den7,
       p.Den1 + p.Den2 + p.Den3 + p.Den4 + p.Den5 + p.Den6 + p.Den7 AS Vkupno
FROM PlanPer p
LEFT JOIN Komint k ON k.Sifra_Kup = p.Sifra_Kup
LEFT JOIN KatArt a ON a.Sifra_Art = p.Sifra_Art
LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
WHERE (@Sifra_Art_Od IS NULL OR p.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR p.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup IS NULL OR p.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Obj IS NULL OR p.Sifra_Obj = @Sifra_Obj)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr)
  AND (@Lokacija IS NULL OR CAST(a.Lokacija AS TEXT) = CAST(@Lokacija AS TEXT))
ORDER BY p.Sifra_Kup, p.Sifra_Obj, p.Sifra_Art;
