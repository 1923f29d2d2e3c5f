-- Stand-in for SQL Server: procedure sp_DajZalihaZoMagSerBr @Sifra_Oe, @Sifra_Art, @LotBr, @Sostojba
-- OUTPUT (UnvMater.NajdiZalihaSerBr; MaskProd, the stock of a lot / serial number when Konfig
-- KojaFirma is not SOLROZO): in less out of unit @Sifra_Oe's items of article @Sifra_Art with lot
-- @LotBr (Stavr.KontrSer).
SELECT COALESCE(SUM(CASE WHEN VlIzl = 'V' THEN Kolic WHEN VlIzl = 'I' THEN -Kolic ELSE 0 END), 0) AS Sostojba
FROM Stavr
WHERE Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND Sifra_Art = @Sifra_Art AND KontrSer = @LotBr;
