-- Stand-in for SQL Server: procedure sp_PreglScanListiPoDat @Sifra_Oe, @Tip_Lista, @Datum_Od,
-- @Datum_Do, @Broj_Lista_Od, @Broj_Lista_Do (a-anal_scan_lista, IzvWHM.AnalSkanLista): the unit's
-- scan lists of the type (1 out, 2 in) from @Datum_Od up to the day before @Datum_Do (the screen
-- sends the day after the one shown) and in the number range, each scanned article with what the
-- document the list was taken into holds of it on the warehouse, and the difference.
SELECT l.Sifra_Oe, l.Tip_Lista, l.Broj_Lista, l.Datum_Lista, s.Sifra_Art, k.ImeArt, k.EdMera, s.LotBr, s.Lokacija,
       SUM(s.Kolic) AS KolScan, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok,
       COALESCE((SELECT SUM(ABS(m.Kolic)) FROM MagStavr m WHERE m.DokrID = l.DokrID AND m.Sifra_Art = s.Sifra_Art), 0) AS KolDok,
       SUM(s.Kolic) - COALESCE((SELECT SUM(ABS(m.Kolic)) FROM MagStavr m WHERE m.DokrID = l.DokrID AND m.Sifra_Art = s.Sifra_Art), 0) AS Razlika
FROM ScanLista l JOIN ScanListaSta s ON s.Sifra_Oe = l.Sifra_Oe AND s.Tip_Lista = l.Tip_Lista AND s.Broj_Lista = l.Broj_Lista
     LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Dokr d ON d.DokrID = l.DokrID
WHERE (@Sifra_Oe IS NULL OR l.Sifra_Oe = @Sifra_Oe) AND l.Tip_Lista = @Tip_Lista
  AND (@Datum_Od IS NULL OR l.Datum_Lista >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR l.Datum_Lista < date(@Datum_Do))
  AND (@Broj_Lista_Od IS NULL OR l.Broj_Lista >= @Broj_Lista_Od) AND (@Broj_Lista_Do IS NULL OR l.Broj_Lista <= @Broj_Lista_Do)
GROUP BY l.Sifra_Oe, l.Tip_Lista, l.Broj_Lista, l.Datum_Lista, s.Sifra_Art, k.ImeArt, k.EdMera, s.LotBr, s.Lokacija, d.Sifra_dok, d.Broj_dok, l.DokrID
ORDER BY l.Broj_Lista, s.Sifra_Art;
