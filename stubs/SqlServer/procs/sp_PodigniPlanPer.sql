-- Stand-in for SQL Server: procedure sp_PodigniPlanPer @Sifra_Kup, @Sifra_Obj (a-planper,
-- BazaPlanPer.PodigniDodatno): the buyer's (outlet's) standing weekly quantities by article.
SELECT p.Sifra_Art, a.ImeArt, p.Den1, p.Den2, p.Den3, p.Den4, p.Den5, p.Den6, p.Den7, p.Den8, p.Den9, p.Den10
FROM PlanPer p LEFT JOIN KatArt a ON a.Sifra_Art = p.Sifra_Art
WHERE p.Sifra_Kup = @Sifra_Kup AND IFNULL(p.Sifra_Obj, 0) = IFNULL(CAST(@Sifra_Obj AS INTEGER), 0)
ORDER BY p.rowid;
