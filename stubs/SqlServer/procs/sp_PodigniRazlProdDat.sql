-- Stand-in for SQL Server: procedure sp_PodigniRazlProdDat, the review of one retail price-difference
-- document (IzvFin.PreglRazlProd, a-pregl_razlprod): its items with the article's name and unit,
-- the quantity, old and new price, the amount in (V) or out (I), and the document's date as output
-- @Datum_Dok (the report's header).
SELECT r.Sifra_Art, IFNULL(k.ImeArt, '') AS ImeArt, IFNULL(k.EdMera, '') AS EdMera, r.Kolic, r.StaraCena, r.NovaCena,
       CASE WHEN r.VlIzl = 'V' THEN r.Iznos_Razl ELSE 0 END AS Vlez,
       CASE WHEN r.VlIzl = 'I' THEN r.Iznos_Razl ELSE 0 END AS Izlez, r.PTar, r.POsn
FROM RazlProd r LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_Art
WHERE r.Sifra_oe = @Sifra_OE AND r.Broj_RazlProd = @Broj_RazlProd
ORDER BY r.rowid;
SELECT MAX(Datum_Dok) AS Datum_Dok FROM RazlProd WHERE Sifra_oe = @Sifra_OE AND Broj_RazlProd = @Broj_RazlProd;
