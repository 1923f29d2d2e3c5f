-- Stand-in for SQL Server: procedure sp_PregledPoBrojNaPotvrda (a-preg-po-brpotv, IzvCD.PreglPoBrPotvrda):
-- the vehicles sold (outgoing documents' lines of articles with a row in Vozila) by the number of their
-- traffic confirmation (Vozila.PotvrdaSoobr) between @PotvrdaBr_Od and @PotvrdaBr_Do: confirmation,
-- approval mark (@GarancBr: Vozila.OznakaOdobr), chassis, document and buyer; filters @Sifra_Art and the
-- document dates.
SELECT v.PotvrdaSoobr, v.OznakaOdobr, s.Sifra_Art, a.ImeArt, IFNULL(NULLIF(s.KontrSer, ''), v.BrSasija) AS KontrSer, v.BrMotor,
       d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok, d.Sifra_Kup, k.ImeKup
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN Vozila v ON v.Sifra_Art = s.Sifra_Art
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE d.VlIzl = 'I'
  AND (@PotvrdaBr_Od IS NULL OR v.PotvrdaSoobr >= @PotvrdaBr_Od)
  AND (@PotvrdaBr_Do IS NULL OR v.PotvrdaSoobr <= @PotvrdaBr_Do)
  AND (@GarancBr IS NULL OR v.OznakaOdobr = @GarancBr)
  AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
ORDER BY v.PotvrdaSoobr, d.Datum_dok;
