-- Stand-in for SQL Server: procedure SP_PodigniRazlFin, the items of one financial-difference
-- document (unit, number) with the article's name and unit (BazaFinRazl.DodeliStavkiOdReader).
SELECT r.Sifra_Art, r.PTar, r.POsn, r.VlIzl, r.Iznos_Razl, IFNULL(k.ImeArt, '') AS ImeArt, IFNULL(k.EdMera, '') AS SEdMera,
       r.Datum_Dok, r.Sifra_nal, r.Broj_nal
FROM RazlFin r LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_Art
WHERE r.Sifra_oe = @Sifra_oe AND r.Broj_RazlFin = @Broj_RazlFin
ORDER BY r.rowid;
SELECT 0 AS Greska;
