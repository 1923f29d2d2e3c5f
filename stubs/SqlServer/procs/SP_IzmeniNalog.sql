-- Stand-in for SQL Server: procedure SP_IzmeniNalog: a journal type changed, the values of SP_ZacuvajNalog.
UPDATE TipNal SET
    ImeNal = @ImeNal, Knizi = @Knizi, SvojNal = @SvojNal, MoraSubAn = @MoraSubAn,
    NorrelorDanok = @NorrelorDanok, NorrelorDanokDev = @NorrelorDanokDev,
    PredlDatNaDok = @PredlDatNaDok, VoDDV_KNig = @VoDDV_Knig, KojaKnigaFakt = @KojaKnigaFakt,
    Kto_Blag = @Kto_Blag, Predl_Nar_Nal = @Predl_Nar_Nal
WHERE Sifra_Nal = @Sifra_Nal;
