-- Stand-in for SQL Server: procedure sp_ZacuvajSSCC_Artikli (BazaMagStavr.ZacuvajSSCC, a-magstavr with
-- Konfig dalisscc, and BazaDokRabNal.ZacuvajSSCC / ZacuvajSSCC_Artikli, the work orders' receipts with
-- Konfig dalissccedenartpriem or dalissccpovekeartpriem): one article row of pallet @SSCC_Oznaka,
-- its row @Rbr, @GTIN, @Sifra_Art, @LotBr, @RokRed and @Kolic, kept in SSCC_Artikli.
INSERT INTO SSCC_Artikli (SSCC_Oznaka, Rbr, GTIN, Sifra_Art, LotBr, RokRed, Kolic)
VALUES (@SSCC_Oznaka, @Rbr, @GTIN, @Sifra_Art, @LotBr, @RokRed, @Kolic);
