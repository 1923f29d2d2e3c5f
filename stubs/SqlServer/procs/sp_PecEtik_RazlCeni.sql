-- Stand-in for SQL Server: procedure sp_PecEtik_RazlCeni (a document's labels with "raised prices" or
-- "lowered prices" chosen: a-pec_lab_prdok2, PecEtikNov; PecEtik's document labels): the items of
-- document @Sifra_OE/@Sifra_Dok/@Broj_Dok (from sender @Sifra_Prim when given) as SP_StavkiPoDok gives
-- them, only of the articles whose price in that unit changed on the document's day (RazlCeni of the
-- unit dated the document's date): up (KrajnaCena above PocetnaCena) with @ZgolNam 'Z', down with 'N'.
-- @Imadodatna is always NULL from both callers (PecEtik, PecEtikNov).
SELECT s.*, k.ImeArt AS ImeArt, k.EdMera AS SEdMera, IFNULL(k.SMatUsl, 'M') AS SMatUsl, IFNULL(k.Tezina, 0) AS Tezina,
       IFNULL(k.Alt_Sifra, '') AS Alt_Sifra, IFNULL(d.Kasa, 0) AS Kasa, IFNULL(d.Kurs, 1) AS Kurs,
       ROUND(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS Iznos,
       IFNULL(k.Nom, '') AS Nomen, IFNULL(k.ImeArt2, '') AS ImeArt2, IFNULL(NULLIF(k.ImaKomerc, 0), 1) AS ImaKomerc, IFNULL(s.POsn, 0) AS ProcOsn,
       IFNULL(k.DeklArt, '') AS DeklArt, IFNULL(k.Alt_Ime, '') AS Alt_Ime, k.DogCena AS DogCena, k.MalCena AS MalCena, k.GotCena AS GotCena, k.SpeCena AS SpeCena,
       IFNULL(k.Alt_Ime2, '') AS Alt_ime2, '' AS Ime_3, '' AS Ime_4, IFNULL(p.Ime_Podg, '') AS Ime_Podg, IFNULL(d.Ispratnica, '') AS Ispratnica,
       k.Sifra_Tar AS Sifra_Tar
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
  AND (@Sifra_Prim IS NULL OR d.Sifra_Prim = @Sifra_Prim)
  AND EXISTS (SELECT 1 FROM RazlCeni r WHERE r.Sifra_OE = d.Sifra_oe AND r.Sifra_Art = s.Sifra_Art AND date(r.Datum_Razl) = date(d.Datum_dok)
              AND CASE WHEN @ZgolNam = 'Z' THEN r.KrajnaCena > r.PocetnaCena ELSE r.KrajnaCena < r.PocetnaCena END)
ORDER BY s.RBr, s.DokID;
