-- Stand-in for SQL Server: procedure sp_Lanvenex_Zal_Druga_Baza @ImeBaza, @Sifra_Oe, @Sifra_Art
-- (UnvMater.ProvZalOdDrugaBaza; a-matdok's item stock with Konfig ZalOdDrugaBaza_Dok (and _Dok2) naming
-- the other database, for the unit ZalOdDrugaBaza_Oe_Ovde): the stock of article @Sifra_Art in that
-- database's unit @Sifra_Oe (ZalOdDrugaBaza_Oe_Tamu), in V less out I (Stavr). The stand-in keeps one
-- database, so @ImeBaza names no other: the stock is read from its own tables.
SELECT COALESCE(SUM(CASE WHEN VlIzl = 'V' THEN Kolic WHEN VlIzl = 'I' THEN -Kolic ELSE 0 END), 0) AS Zaliha
FROM Stavr
WHERE Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND Sifra_Art = @Sifra_Art;
