-- Stand-in for SQL Server: procedure sp_Sostojba_SoMag @Sifra_OE, @Sifra_Art, @LotBr (MaskDokRabNal
-- with Konfig daliboivel D: the stock of an article's colour and size, its lot, in the unit;
-- DajZalihaSoMagPelveLin): the sum of the lot's warehouse items (MagStavr) in the unit.
SELECT IFNULL(SUM(CASE WHEN VlIzl = 'I' THEN -Kolic ELSE Kolic END), 0) AS Sostojba FROM MagStavr
WHERE Sifra_Oe = CAST(@Sifra_OE AS INTEGER) AND Sifra_Art = @Sifra_Art AND LotBr = @LotBr;
