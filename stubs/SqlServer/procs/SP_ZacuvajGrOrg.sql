-- Stand-in for SQL Server: procedure SP_ZacuvajGrOrg (BazaGrOrg, a-grorg): a new group of units.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Edinstvena, Aktivna, GotovPro, ZaedPlanCeni, DaliPogon, Oznaka, Zaokr_ZC, DanCeni, FinIzvKod)
VALUES (@Sif_GrOrg, @Ime_GrOrg, @Edinstvena, @Aktivna, @GotovPro, @ZaedPlanCeni, @DaliPogon, @Oznaka, @Zaokr_ZC, @DanCeni, @FinIzvKod);
