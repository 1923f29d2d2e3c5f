-- Stand-in for SQL Server: procedure sp_PodigniPlanPatGrProizSta, a salesman's monthly plan's rows
-- with the group's name (subgroup, or Drugo1 when the grouping is D) (a-plan_grupa_proiz).
SELECT s.Rbr, s.Sifra_Podel, CASE WHEN s.KojaPodel = 'D' THEN d.Ime ELSE p.Ime END AS ImePodel, s.Kolicina, s.NetoProd, s.RazlCena
FROM PlanPatGrProizSta s LEFT JOIN lkp_Podgrupi p ON p.Sifra = s.Sifra_Podel LEFT JOIN lkp_Drugo1 d ON d.Sifra = s.Sifra_Podel
WHERE s.Sifra_Pat = @Sifra_Pat AND s.Godina = @Godina AND s.Mesec = @Mesec AND IFNULL(s.KojaPodel, '') = IFNULL(@KojaPodel, '')
ORDER BY s.Rbr;
