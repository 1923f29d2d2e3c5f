-- Stand-in for SQL Server: procedure SP_PodigniPlanProSta, the items of a production plan in their
-- order (BazaPlanPro.DodeliStavkiOdReader), with the article's name and unit from KatArt. Returns 0.
SELECT p.Sifra_Art, p.KontrSer, p.Kolic, p.Koefic, p.Presm_Kolic, p.Zaliha, p.GotovSur, k.ImeArt, k.EdMera AS SEdMera,
    0 AS RETURN_VALUE
FROM PlanProSta p LEFT JOIN KatArt k ON k.Sifra_Art = p.Sifra_Art
WHERE p.Sif_GrOrg = @Sif_GrOrg AND p.Sifra_nar = @Sifra_nar AND p.Broj_Plan = @Broj_Plan ORDER BY p.Rbr;
