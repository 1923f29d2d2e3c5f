-- Stand-in for SQL Server: procedure SP_IzmeniAnal: a changed analytic account (the values of
-- SP_ZacuvajAnal).
UPDATE Anal SET
    ImeAnal = @ImeAnal, ImeAnal2 = @ImeAnal2, SImeAnal = @SImeAnal, SImeAnal2 = @SImeAnal2, DaliOrg = @DaliOrg,
    DaliKupuv = @DaliKupuv, DaliDev = @DaliDev, OtvPrenos = @OtvPrenos, MozeTrans = @MozeTrans,
    Prenos_PoOE = @Prenos_PoOE, DanMaskGlk = @DanMaskGlk, Sufiks_Avt = @Sufiks_Avt, DetalDiv = @DetalDiv,
    VoDDVPrijava = @VoDDVPrijava, SoTrosok = @SoTrosok, DaliVidTros = @DaliVidTros,
    DaliRazniTros = @DaliRazniTros, RaspPoArt = @RaspPoArt, Str_Kto = @Str_Kto
WHERE Kto_Anal = @Kto_Anal;
