-- Stand-in for SQL Server: procedure SP_StavkiPoDok, the items of one material document by unit,
-- type and number, in their order: the Stavr columns (BazaDokr.DodeliStavkiOdReader), the
-- article's name and unit, the header's cash discount and rate (the fiscal printers' readers) and
-- the line amount (the printed forms); the article's barcode, names, packing, tax rate, declaration
-- and catalog prices (PecEtik: a document's labels, a-pec_lab_prdok; PecEtikNov, a-pec_lab_prdok2, also
-- the second alternative name, the subgroup's name and the header's dispatch note). @Sifra_Kup, when given, keeps the client's documents only.
-- @DokrID, when given, picks the document by its ID instead (a-zprerab's "Prevzemi", which also reads the
-- article's tariff as Sifra_Tar). @Sifra_Prim and @Imadodatna are named only: the header is read by
-- unit, type and number alone (SP_PodigniDokr), and a transfer's parallel copy by SP_DokrId.
SELECT s.*, k.ImeArt AS ImeArt, k.EdMera AS SEdMera, IFNULL(k.SMatUsl, 'M') AS SMatUsl, IFNULL(k.Tezina, 0) AS Tezina,
       IFNULL(k.Alt_Sifra, '') AS Alt_Sifra, '' AS ImeBoja, '' AS ImeVelic, IFNULL(k.MKProiz, '') AS MkProiz, '' AS Tekst_Kasa_AnFin, IFNULL(d.Kasa, 0) AS Kasa, IFNULL(d.Kurs, 1) AS Kurs,
       ROUND(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS Iznos,
       IFNULL(k.Nom, '') AS Nomen, IFNULL(k.ImeArt2, '') AS ImeArt2, IFNULL(NULLIF(k.ImaKomerc, 0), 1) AS ImaKomerc, IFNULL(s.POsn, 0) AS ProcOsn,
       IFNULL(k.DeklArt, '') AS DeklArt, IFNULL(k.Alt_Ime, '') AS Alt_Ime, k.DogCena AS DogCena, k.MalCena AS MalCena, k.GotCena AS GotCena, k.SpeCena AS SpeCena,
       IFNULL(k.Alt_Ime2, '') AS Alt_ime2, '' AS Ime_3, '' AS Ime_4, IFNULL(p.Ime_Podg, '') AS Ime_Podg, IFNULL(d.Ispratnica, '') AS Ispratnica,
       k.Sifra_Tar AS Sifra_Tar
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
WHERE (d.DokrID = @DokrID OR (@DokrID IS NULL AND d.Sifra_oe = @Sifra_oe AND d.Sifra_dok = @Sifra_dok AND d.Broj_dok = @Broj_Dok))
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
ORDER BY s.RBr, s.DokID;
