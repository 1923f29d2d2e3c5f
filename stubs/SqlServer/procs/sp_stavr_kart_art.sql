-- Stand-in for SQL Server: procedure sp_stavr_kart_art, the item card (IzvMater.KarticaArtikal):
-- the article's document items in @Sifra_OE (all units when null) between the optional document
-- dates, for one partner when @Sifra_Kup is given; inputs (V) and outputs (I) with their value.
-- The card is not told "Prod cena" or "so DDV" (its report picks by its ProdCena and VI
-- parameters), so each item also comes at the sales price (ProdCena: a receipt at the article's
-- price, KatArt.Cena, an output at its own) with its value without and with the tariff's tax.
SELECT s.Datum_Dok, s.Sifra_Dok, s.Broj_Dok, s.Sifra_OE, s.VlIzl,
       CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END AS Vlez,
       CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END AS Izlez,
       s.Cena, s.Kolic * s.Cena AS Iznos, a.ImeArt, a.EdMera,
       CASE WHEN s.VlIzl = 'V' THEN a.Cena ELSE s.Cena END AS ProdCena,
       s.Kolic * CASE WHEN s.VlIzl = 'V' THEN a.Cena ELSE s.Cena END AS ProdIznos,
       s.Kolic * CASE WHEN s.VlIzl = 'V' THEN a.Cena ELSE s.Cena END * (1 + COALESCE(t.ProcOsn, 0) / 100.0) AS ProdIznosDDV
FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE s.Sifra_Art = @Sifra_Art
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Datum_Dok_Od IS NULL OR s.Datum_Dok >= @Datum_Dok_Od)
  AND (@Datum_Dok_Do IS NULL OR s.Datum_Dok <= @Datum_Dok_Do)
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
ORDER BY s.Datum_Dok, s.DokID;
