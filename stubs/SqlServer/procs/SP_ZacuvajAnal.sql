-- Stand-in for SQL Server: procedure SP_ZacuvajAnal (BazaAnal.ParamOpst, a-ktoan): a new analytic
-- account with every value it is sent.
INSERT INTO Anal (
    Kto_Anal, ImeAnal, ImeAnal2, SImeAnal, SImeAnal2, DaliOrg, DaliKupuv, DaliDev, OtvPrenos, MozeTrans,
    Prenos_PoOE, DanMaskGlk, Sufiks_Avt, DetalDiv, VoDDVPrijava, SoTrosok, DaliVidTros, DaliRazniTros,
    RaspPoArt, Str_Kto
) VALUES (
    @Kto_Anal, @ImeAnal, @ImeAnal2, @SImeAnal, @SImeAnal2, @DaliOrg, @DaliKupuv, @DaliDev, @OtvPrenos,
    @MozeTrans, @Prenos_PoOE, @DanMaskGlk, @Sufiks_Avt, @DetalDiv, @VoDDVPrijava, @SoTrosok,
    @DaliVidTros, @DaliRazniTros, @RaspPoArt, @Str_Kto
);
