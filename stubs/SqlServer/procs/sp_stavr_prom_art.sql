-- Stand-in for SQL Server: procedure sp_stavr_prom_art, the item card's opening balance
-- (IzvMater.KarticaArtikal): outputs @Vlez, @Izlez (quantities in and out) and @Vr_Vlez,
-- @Vr_Izlez (their values) of the article's items in @Sifra_OE (all units when null) up to the
-- optional document dates; 0 when there are none.
SELECT COALESCE(SUM(CASE WHEN VlIzl = 'V' THEN Kolic END), 0) AS Vlez,
       COALESCE(SUM(CASE WHEN VlIzl = 'I' THEN Kolic END), 0) AS Izlez,
       COALESCE(SUM(CASE WHEN VlIzl = 'V' THEN Kolic * Cena END), 0) AS Vr_Vlez,
       COALESCE(SUM(CASE WHEN VlIzl = 'I' THEN Kolic * Cena END), 0) AS Vr_Izlez
FROM Stavr
WHERE Sifra_Art = @Sifra_Art
  AND (@Sifra_OE IS NULL OR Sifra_OE = @Sifra_OE)
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od)
  AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Sifra_Kup IS NULL OR Sifra_Kup = @Sifra_Kup);
