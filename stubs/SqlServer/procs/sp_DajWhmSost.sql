-- Stand-in for SQL Server: procedure sp_DajWhmSost @sifra_oe, @sifra_art, @LotBr, @Lokac_ID,
-- @Sifra_KatStatus, @SSCC_Oznaka, @Sostojba OUTPUT (UnvMater.NajdiSostWMS; ProvMinusJako, the
-- negative-stock check of a document's items kept by warehouse location, Konfig poc_dat_whm10): what
-- warehouse unit @sifra_oe holds of article @sifra_art at location @Lokac_ID in lot @LotBr with
-- status @Sifra_KatStatus (and, when given, on pallet @SSCC_Oznaka), from its warehouse items
-- (MagStavr).
SELECT COALESCE(SUM(CASE WHEN VlIzl = 'I' THEN -Kolic ELSE Kolic END), 0) AS Sostojba FROM MagStavr
WHERE Sifra_Oe_WHM = CAST(@sifra_oe AS INTEGER) AND Sifra_Art = @sifra_art
  AND IFNULL(Lokacija, '') = IFNULL(@Lokac_ID, '') AND IFNULL(LotBr, '') = IFNULL(@LotBr, '')
  AND IFNULL(Sifra_KatStatus, '') = IFNULL(@Sifra_KatStatus, '')
  AND (@SSCC_Oznaka IS NULL OR SSCC_Oznaka = @SSCC_Oznaka);
