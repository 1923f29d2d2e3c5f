-- Stand-in for SQL Server: procedure sp_StavkiPoDok_Ser (IzvMater.FakturaKalkulacija.vb FakturaKalkulacija: a-ispfakt's
-- invoice or valued delivery note on the vehicle form, Spec_Forma_Pec V, with Konfig MatDokSoSerBr D):
-- the items of document @Sifra_OE / @Sifra_Dok / @Broj_Dok as SP_StavkiPoDok gives them, with the
-- vehicle's data (Vozila: mark, chassis and engine numbers, year, registration); @KontrSer and
-- @Sifra_Art, when given, keep the item of that serial number and article; @Sifra_Kup the client's
-- document only. @SpecFra, @Sifra_Prim, @Imadodatna and @DajDobav have nothing here to act on.
SELECT s.*, k.ImeArt AS ImeArt, k.EdMera AS SEdMera, IFNULL(k.SMatUsl, 'M') AS SMatUsl, IFNULL(k.Tezina, 0) AS Tezina,
       IFNULL(k.Alt_Sifra, '') AS Alt_Sifra, '' AS ImeBoja, '' AS ImeVelic, IFNULL(k.MKProiz, '') AS MkProiz, '' AS Tekst_Kasa_AnFin, IFNULL(d.Kasa, 0) AS Kasa, IFNULL(d.Kurs, 1) AS Kurs,
       ROUND(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS Iznos,
       IFNULL(k.Nom, '') AS Nomen, IFNULL(k.ImeArt2, '') AS ImeArt2, IFNULL(NULLIF(k.ImaKomerc, 0), 1) AS ImaKomerc, IFNULL(s.POsn, 0) AS ProcOsn,
       IFNULL(k.DeklArt, '') AS DeklArt, IFNULL(k.Alt_Ime, '') AS Alt_Ime, k.DogCena AS DogCena, k.MalCena AS MalCena, k.GotCena AS GotCena, k.SpeCena AS SpeCena,
       IFNULL(k.Alt_Ime2, '') AS Alt_ime2, '' AS Ime_3, '' AS Ime_4, IFNULL(p.Ime_Podg, '') AS Ime_Podg, IFNULL(d.Ispratnica, '') AS Ispratnica,
       k.Sifra_Tar AS Sifra_Tar, v.KomOznaka, v.BrSasija, v.BrMotor, v.GodProiz, v.Registracija
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN Vozila v ON v.Sifra_Art = s.Sifra_Art
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
  AND (@KontrSer IS NULL OR s.KontrSer = @KontrSer) AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art)
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
ORDER BY s.RBr, s.DokID;
