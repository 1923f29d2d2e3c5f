-- Stand-in for SQL Server: procedure sp_Daj_SSCCiArt @SSCC_Oznaka, @Sifra_Art, OUTPUT @Postoi (BazaTenokSSCC.vb
-- DajSSCC_IArt: a-magstavr saving an incoming document with Konfig dalisscc D, MaskMagStavr.ProveriStavki.vb; the work
-- orders' receipts, MaskDokRabNal.ProveriStavki.vb): whether pallet @SSCC_Oznaka already carries article @Sifra_Art,
-- from the pallets' articles (SSCC_Artikli): 1 when it does, else 0.
SELECT CASE WHEN EXISTS (SELECT 1 FROM SSCC_Artikli a WHERE a.SSCC_Oznaka = @SSCC_Oznaka AND a.Sifra_Art = @Sifra_Art)
    THEN 1 ELSE 0 END AS Postoi;
