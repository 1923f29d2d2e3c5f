-- Stand-in for SQL Server: procedure SP_ZacuvajNalog (BazaTipNal.ParamOpst): a journal type, with every value
-- it is sent in its TipNal column.
INSERT INTO TipNal (
    Sifra_Nal, ImeNal, Knizi, SvojNal, MoraSubAn, NorrelorDanok, NorrelorDanokDev, PredlDatNaDok,
    VoDDV_KNig, KojaKnigaFakt, Kto_Blag, Predl_Nar_Nal
) VALUES (
    @Sifra_Nal, @ImeNal, @Knizi, @SvojNal, @MoraSubAn, @NorrelorDanok, @NorrelorDanokDev,
    @PredlDatNaDok, @VoDDV_Knig, @KojaKnigaFakt, @Kto_Blag, @Predl_Nar_Nal
);
