-- Stand-in for SQL Server: procedure SP_IzmeniTipNarac: an order type changed, the values of SP_ZacuvajTipNarac.
UPDATE TipNarac SET
    ImeNar = @ImeNar, VlIzl = @VlIzl, Naslov = @Naslov, Plus_Minus = @Plus_Minus,
    NacinZatv = @NacinZatv, Obrazec = @Obrazec, Sifra_GrNar = @Sifra_GrNar, DaliDev = @DaliDev,
    DaliVredn = @DaliVredn, Dali_BO = @Dali_BO, Oznaka_Obrazec = @Oznaka_Obrazec,
    Sifra_Nar_Otkaz = @Sifra_Nar_Otkaz, DaliKolic = @DaliKolic, VleziRabati = @VleziRabati,
    VleziCena = @VleziCena, VleziCenaM = @VleziCenam, Prov_Limit = @Prov_Limit,
    def3Kade = @def3Kade, DefTekstDolu = @DefTekstDolu
WHERE Sifra_Nar = @Sifra_Nar;
