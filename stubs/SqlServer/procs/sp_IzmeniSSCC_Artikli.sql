-- Stand-in for SQL Server: procedure sp_IzmeniSSCC_Artikli (BazaMagStavr.ZacuvajSSCC and
-- BazaDokRabNal.ZacuvajSSCC: a document's item on a pallet already holding that article, mark "I"):
-- the row of article @Sifra_Art on pallet @SSCC_Oznaka in SSCC_Artikli takes @GTIN, @LotBr, @RokRed
-- and @Kolic.
UPDATE SSCC_Artikli SET GTIN = @GTIN, LotBr = @LotBr, RokRed = @RokRed, Kolic = @Kolic
WHERE SSCC_Oznaka = @SSCC_Oznaka AND Sifra_Art = @Sifra_Art;
