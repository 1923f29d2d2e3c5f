-- Stand-in for SQL Server: procedure sp_ZacuvajPlanPatGrProizSta, one row of a salesman's monthly plan
-- (a-plan_grupa_proiz). A change saves the rows again without deleting them first
-- (BazaPlanPatGrProiz.DodatnoIzm), so the row in the same place or of the same group is replaced.
DELETE FROM PlanPatGrProizSta WHERE Sifra_Pat = @Sifra_Pat AND Godina = @Godina AND Mesec = @Mesec
    AND IFNULL(KojaPodel, '') = IFNULL(@KojaPodel, '') AND (Rbr = @Rbr OR Sifra_Podel = @Sifra_Podel);
INSERT INTO PlanPatGrProizSta (Sifra_Pat, Godina, Mesec, KojaPodel, Rbr, Sifra_Podel, Kolicina, NetoProd, RazlCena)
VALUES (@Sifra_Pat, @Godina, @Mesec, IFNULL(@KojaPodel, ''), @Rbr, @Sifra_Podel, @Kolicina, @NetoProd, @RazlCena);
