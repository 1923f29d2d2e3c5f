-- Stand-in for SQL Server: procedure SP_ZacuvajTipDok (BazaTipDok.ParamOpst): a document type, with every value
-- it is sent in its TipDok column.
INSERT INTO TipDok (
    Sifra_dok, Sifra_Nal, ImeDok, NaslovDok, NaslovIspr, NaslovPrIme, NaslovObicPr, NaslovKlist,
    DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, Anal_Prof, DaliFin, DaliMarza, ProTar,
    VoDDV_Knig, VoTrg_Knig, KoeKto, AnalKupDob, Sif_GrDok, DaliFisc, Koi_FixText, AmbDali,
    MozeRasknKaf, ImaDanok, Sifra_Dok_Raskn, Sifra_Dok_RasknNeg, Prov_Limit, DaliStorno,
    Sifra_Kup_Tipd, Oznaka_Obrazec
) VALUES (
    @Sifra_Dok, @Sifra_Nal, @ImeDok, @NaslovDok, @NaslovIspr, @NaslovPrIme, @NaslovObicPr,
    @NaslovKList, @DaliMater, @Dev, @Plus_Minus, @Vl_Izl, @TipDok, @Sifra_Za, @Anal_Prof, @DaliFin,
    @DaliMarza, @ProTar, @VoDDV_Knig, @VoTrg_Knig, @KoeKto, @AnalKupDob, @Sif_GrDok, @DaliFisc,
    @KoiFixText, @AmbDali, @MozeRasknKaf, @ImaDanok, @Sifra_Dok_Raskn, @Sifra_Dok_RasknNeg,
    @Prov_Limit, @DaliStorno, @Sifra_Kup_Tipd, @Oznaka_Obrazec
);
