-- Stand-in for SQL Server: procedure sp_PodigniRazlFinDat, the review of one financial-difference
-- document (IzvFin.PreglFinRazl, a-pregl_finrazl): its items, and the document's date as @Datum_Dok.
SELECT r.Sifra_oe, r.Broj_RazlFin, r.Sifra_Art, IFNULL(k.ImeArt, '') AS ImeArt, IFNULL(k.EdMera, '') AS EdMera, r.VlIzl,
       CASE WHEN r.VlIzl = 'V' THEN r.Iznos_Razl ELSE 0 END AS Vlez, CASE WHEN r.VlIzl = 'I' THEN r.Iznos_Razl ELSE 0 END AS Izlez,
       r.PTar, r.POsn, r.Datum_Dok
FROM RazlFin r LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_Art
WHERE r.Sifra_oe = IFNULL(@Sifra_OE, r.Sifra_oe) AND r.Broj_RazlFin = IFNULL(@Broj_RazlFin, r.Broj_RazlFin)
ORDER BY r.rowid;
SELECT MAX(Datum_Dok) AS Datum_Dok FROM RazlFin
WHERE Sifra_oe = IFNULL(@Sifra_OE, Sifra_oe) AND Broj_RazlFin = IFNULL(@Broj_RazlFin, Broj_RazlFin);
