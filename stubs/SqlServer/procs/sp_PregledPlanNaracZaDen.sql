-- Stand-in for SQL Server: procedure sp_PregledPlanNaracZaDen @Sifra_Oe, @Sifra_Reg_Od, @Sifra_Reg_Do,
-- @Sifra_Kup_Od, @Sifra_Kup_Do, @Den, @BezRelacija (a-pec_nednarac, IzvPlan.PecNedNarac): the standing
-- weekly orders for one day of the week (@Den 1 Monday ... 7 Sunday) by buyer and article, for the
-- buyers in the code and region ranges, of the buyer's object @Sifra_Obj when sent (a document's
-- "take over from the plan", MaskDokr).
-- @Sifra_Oe changes nothing: the standing orders (PlanPer) are kept per buyer and object, not per unit.
SELECT p.Sifra_Kup, k.ImeKup, k.Adresa, IFNULL(g.ImeGrad, k.SMesto) AS ImeGrad, p.Sifra_Obj, p.Sifra_Art, a.ImeArt, a.EdMera,
       CASE @Den WHEN 1 THEN p.Den1 WHEN 2 THEN p.Den2 WHEN 3 THEN p.Den3 WHEN 4 THEN p.Den4 WHEN 5 THEN p.Den5
                 WHEN 6 THEN p.Den6 ELSE p.Den7 END AS Kolic
FROM PlanPer p
LEFT JOIN Komint k ON k.Sifra_Kup = p.Sifra_Kup
LEFT JOIN Grad g ON g.Sifra_Grad = k.Sifra_Grad
LEFT JOIN KatArt a ON a.Sifra_Art = p.Sifra_Art
WHERE CASE @Den WHEN 1 THEN p.Den1 WHEN 2 THEN p.Den2 WHEN 3 THEN p.Den3 WHEN 4 THEN p.Den4 WHEN 5 THEN p.Den5
                WHEN 6 THEN p.Den6 ELSE p.Den7 END <> 0
  AND (@Sifra_Kup_Od IS NULL OR p.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR p.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Sifra_Reg_Od IS NULL OR CAST(k.Sifra_reg AS INTEGER) >= @Sifra_Reg_Od) AND (@Sifra_Reg_Do IS NULL OR CAST(k.Sifra_reg AS INTEGER) <= @Sifra_Reg_Do)
  AND (@Sifra_Obj IS NULL OR p.Sifra_Obj = @Sifra_Obj)
ORDER BY p.Sifra_Kup, p.Sifra_Art;
