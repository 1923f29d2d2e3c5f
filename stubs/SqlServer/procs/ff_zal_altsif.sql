-- Stand-in for SQL Server: procedure ff_zal_altsif @Sifra_Oe, @Sifra_Art, @Zaliha OUTPUT (UnvFF.NajdiZalFF;
-- a-matdok's item with Konfig ZalOdDrugaBazaPrik D, the second stock "Zal2"): the stock in unit
-- @Sifra_Oe (Stavr, in V less out I) of all the articles sharing article @Sifra_Art's alternative code
-- (KatArt.alt_sifra), itself included; 0 when it has none.
SELECT COALESCE(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic WHEN s.VlIzl = 'I' THEN -s.Kolic ELSE 0 END), 0) AS Zaliha
FROM KatArt a JOIN KatArt b ON TRIM(b.alt_sifra) = TRIM(a.alt_sifra)
     JOIN Stavr s ON s.Sifra_Art = b.Sifra_Art AND s.Sifra_OE = CAST(@Sifra_Oe AS INTEGER)
WHERE a.Sifra_Art = @Sifra_Art AND TRIM(COALESCE(a.alt_sifra, '')) <> '';
