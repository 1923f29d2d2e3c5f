-- Stand-in for SQL Server: procedure sp_ZacuvajPlanProSta, one item of a production plan
-- (BazaPlanPro.CistoDodatnoNov): a finished article (GotovSur 'G') or a material ('S'). Returns 0.
INSERT INTO PlanProSta (Sif_GrOrg, Sifra_nar, Broj_Plan, Sifra_Art, KontrSer, Rbr, Kolic, Zaliha, GotovSur, Koefic, Presm_Kolic)
VALUES (@Sif_GrOrg, @Sifra_nar, @Broj_Plan, @Sifra_art, @KontrSer, @Rbr, @Kolic, @Zaliha, @GotovSur, @Koefic, @Presm_Kolic);
SELECT 0 AS RETURN_VALUE;
