-- Stand-in for SQL Server: procedure SP_IzmeniTipDok: a document type changed, the values of SP_ZacuvajTipDok.
UPDATE TipDok SET
    Sifra_Nal = @Sifra_Nal, ImeDok = @ImeDok, NaslovDok = @NaslovDok, NaslovIspr = @NaslovIspr,
    NaslovPrIme = @NaslovPrIme, NaslovObicPr = @NaslovObicPr, NaslovKlist = @NaslovKList,
    DaliMater = @DaliMater, Dev = @Dev, Plus_Minus = @Plus_Minus, Vl_Izl = @Vl_Izl,
    TipDok = @TipDok, Sifra_Za = @Sifra_Za, Anal_Prof = @Anal_Prof, DaliFin = @DaliFin,
    DaliMarza = @DaliMarza, ProTar = @ProTar, VoDDV_Knig = @VoDDV_Knig, VoTrg_Knig = @VoTrg_Knig,
    KoeKto = @KoeKto, AnalKupDob = @AnalKupDob, Sif_GrDok = @Sif_GrDok, DaliFisc = @DaliFisc,
    Koi_FixText = @KoiFixText, AmbDali = @AmbDali, MozeRasknKaf = @MozeRasknKaf,
    ImaDanok = @ImaDanok, Sifra_Dok_Raskn = @Sifra_Dok_Raskn,
    Sifra_Dok_RasknNeg = @Sifra_Dok_RasknNeg, Prov_Limit = @Prov_Limit, DaliStorno = @DaliStorno,
    Sifra_Kup_Tipd = @Sifra_Kup_Tipd, Oznaka_Obrazec = @Oznaka_Obrazec
WHERE Sifra_dok = @Sifra_Dok;
