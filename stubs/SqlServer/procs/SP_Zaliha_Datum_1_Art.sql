-- Stand-in for SQL Server: procedure SP_Zaliha_Datum_1_Art @Sifra_Oe, @Sifra_Art, @Datum_Zal, @Vlez
-- OUTPUT, @Izlez OUTPUT (UnvMater.ZalihaDat_1_Art; a-zapprerab, MaskZapPrerab, the stock of an
-- article on a date): what came into and went out of unit @Sifra_Oe of article @Sifra_Art up to
-- and including @Datum_Zal (Stavr, VlIzl V / I).
SELECT COALESCE(SUM(CASE WHEN VlIzl = 'V' THEN Kolic ELSE 0 END), 0) AS Vlez,
       COALESCE(SUM(CASE WHEN VlIzl = 'I' THEN Kolic ELSE 0 END), 0) AS Izlez
FROM Stavr
WHERE Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND Sifra_Art = @Sifra_Art AND date(Datum_Dok) <= date(@Datum_Zal);
