-- Stand-in for SQL Server: procedure SP_IzmeniGrOrg (BazaGrOrg, a-grorg): a changed group of units.
UPDATE GrOrg SET Ime_GrOrg = @Ime_GrOrg, Edinstvena = @Edinstvena, Aktivna = @Aktivna, GotovPro = @GotovPro, ZaedPlanCeni = @ZaedPlanCeni,
    DaliPogon = @DaliPogon, Oznaka = @Oznaka, Zaokr_ZC = @Zaokr_ZC, DanCeni = @DanCeni, FinIzvKod = @FinIzvKod
WHERE Sif_GrOrg = @Sif_GrOrg;
