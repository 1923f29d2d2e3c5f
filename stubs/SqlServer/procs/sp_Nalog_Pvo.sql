-- Stand-in for SQL Server: procedure sp_Nalog_Pvo @Den, @Sifra_art, @DirDistr (a-narac_komerc,
-- IzvPlan.NarOdKomerc): the order of the sales force for one article and day of the week (@Den 1
-- Monday ... 7 Sunday): each buyer's (and outlet's) standing weekly quantity (PlanPer) of that day,
-- for the buyers of direct distribution or not (Komint.DirDistr) when @DirDistr is given.
SELECT p.Sifra_Kup, k.ImeKup, k.Adresa, IFNULL(g.ImeGrad, k.SMesto) AS ImeGrad, p.Sifra_Obj, p.Sifra_Art, a.ImeArt, a.EdMera,
       CASE @Den WHEN 1 THEN p.Den1 WHEN 2 THEN p.Den2 WHEN 3 THEN p.Den3 WHEN 4 THEN p.Den4 WHEN 5 THEN p.Den5
                 WHEN 6 THEN p.Den6 ELSE p.Den7 END AS Kolic
FROM PlanPer p
LEFT JOIN Komint k ON k.Sifra_Kup = p.Sifra_Kup
LEFT JOIN Grad g ON g.Sifra_Grad = k.Sifra_Grad
LEFT JOIN KatArt a ON a.Sifra_Art = p.Sifra_Art
WHERE p.Sifra_Art = @Sifra_art
  AND CASE @Den WHEN 1 THEN p.Den1 WHEN 2 THEN p.Den2 WHEN 3 THEN p.Den3 WHEN 4 THEN p.Den4 WHEN 5 THEN p.Den5
               WHEN 6 THEN p.Den6 ELSE p.Den7 END <> 0
  AND (@DirDistr IS NULL OR IFNULL(k.DirDistr, 'N') = @DirDistr)
ORDER BY p.Sifra_Kup, p.Sifra_Obj;
