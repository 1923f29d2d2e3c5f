-- Stand-in for SQL Server: procedure SP_PodigniRazlProd, the items of one retail price-difference
-- document (unit, number) with the article's name and unit (BazaRazlProd.DodeliStavkiOdReader).
SELECT r.Sifra_Art, r.PTar, r.POsn, r.Kolic, r.StaraCena, r.NovaCena, r.VlIzl, r.Iznos_Razl, IFNULL(k.ImeArt, '') AS ImeArt,
       IFNULL(k.EdMera, '') AS SEdMera, r.Datum_Dok, r.Sifra_nal, r.Broj_nal, r.DanVredn
FROM RazlProd r LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_Art
WHERE r.Sifra_oe = @Sifra_oe AND r.Broj_RazlProd = @Broj_RazlProd
ORDER BY r.rowid;
SELECT 0 AS Greska;
