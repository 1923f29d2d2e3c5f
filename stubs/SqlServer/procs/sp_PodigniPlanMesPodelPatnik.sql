-- Stand-in for SQL Server: procedure sp_PodigniPlanMesPodelPatnik (a-plan_grupa_proiz, MaskPlanPatGrProiz's
-- Pregled button, IzvMatic.PreglPlanPatnik): the salesmen's monthly plans by group of products
-- (PlanPatGrProiz / PlanPatGrProizSta): salesman, year, month, the group (subgroup, or Drugo1 when the
-- grouping is D) with the quantity, net sales and price difference planned.
SELECT s.Sifra_Pat, COALESCE(pt.ImePat, '') AS ImePat, s.Godina, s.Mesec, s.KojaPodel, s.Rbr, s.Sifra_Podel,
       CASE WHEN s.KojaPodel = 'D' THEN d.Ime ELSE p.Ime END AS ImePodel, s.Kolicina, s.NetoProd, s.RazlCena
FROM PlanPatGrProizSta s
LEFT JOIN Patnici pt ON CAST(pt.Sifra_Pat AS TEXT) = s.Sifra_Pat
LEFT JOIN lkp_Podgrupi p ON p.Sifra = s.Sifra_Podel
LEFT JOIN lkp_Drugo1 d ON d.Sifra = s.Sifra_Podel
ORDER BY s.Sifra_Pat, s.Godina, s.Mesec, s.Rbr;
