-- Stand-in for SQL Server: procedure SP_ZacuvajTipNarac (BazaTipNar.ParamOpst): an order type, with every value
-- it is sent in its TipNarac column.
INSERT INTO TipNarac (
    Sifra_Nar, ImeNar, VlIzl, Naslov, Plus_Minus, NacinZatv, Obrazec, Sifra_GrNar, DaliDev,
    DaliVredn, Dali_BO, Oznaka_Obrazec, Sifra_Nar_Otkaz, DaliKolic, VleziRabati, VleziCena,
    VleziCenaM, Prov_Limit, def3Kade, DefTekstDolu
) VALUES (
    @Sifra_Nar, @ImeNar, @VlIzl, @Naslov, @Plus_Minus, @NacinZatv, @Obrazec, @Sifra_GrNar,
    @DaliDev, @DaliVredn, @Dali_BO, @Oznaka_Obrazec, @Sifra_Nar_Otkaz, @DaliKolic, @VleziRabati,
    @VleziCena, @VleziCenam, @Prov_Limit, @def3Kade, @DefTekstDolu
);
