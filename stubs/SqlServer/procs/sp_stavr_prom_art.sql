-- Stand-in for SQL Server: procedure sp_stavr_prom_art, the item card's opening balance
-- (IzvMater.KarticaArtikal): outputs @Vlez, @Izlez (quantities in and out) and @Vr_Vlez,
-- @Vr_Izlez (their values) of the article's items in @Sifra_OE (all units when null) up to the
-- optional document dates; 0 when there are none. Each item at its price; with @PoProdaznaC 'D'
-- ("Prod cena") a receipt at the article's sales price (KatArt.Cena); with @SoDDV 'D' the tax of
-- the article's tariff added.
SELECT COALESCE(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic END), 0) AS Vlez,
       COALESCE(SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic END), 0) AS Izlez,
       COALESCE(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic * CASE WHEN @PoProdaznaC = 'D' THEN a.Cena ELSE s.Cena END
                         * CASE WHEN @SoDDV = 'D' THEN 1 + COALESCE(t.ProcOsn, 0) / 100.0 ELSE 1 END END), 0) AS Vr_Vlez,
       COALESCE(SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic * s.Cena
                         * CASE WHEN @SoDDV = 'D' THEN 1 + COALESCE(t.ProcOsn, 0) / 100.0 ELSE 1 END END), 0) AS Vr_Izlez
FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE s.Sifra_Art = @Sifra_Art
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Datum_Dok_Od IS NULL OR s.Datum_Dok >= @Datum_Dok_Od)
  AND (@Datum_Dok_Do IS NULL OR s.Datum_Dok <= @Datum_Dok_Do)
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup);
