-- Stand-in for SQL Server: procedure sp_StavkiPoDok_Mag (BazaDokr, with Konfig daliboivel D: a material
-- document's items, also when a-devfri or a-devkalk opens its document; the labels of PecEtik2): the
-- items as SP_StavkiPoDok gives them (with their lot, Stavr.LotBr: "article colour:size"), and the
-- names of the lot's colour and size (Boja, Velicina). @Sifra_Prim and @ImaDodatna are named only, as in
-- SP_StavkiPoDok: the header is read by unit, type and number alone.
SELECT s.*, k.ImeArt AS ImeArt, k.EdMera AS SEdMera, IFNULL(k.SMatUsl, 'M') AS SMatUsl, IFNULL(k.Tezina, 0) AS Tezina,
       IFNULL(k.Alt_Sifra, '') AS Alt_Sifra,
       (SELECT b.ImeBoja FROM Boja b WHERE instr(s.LotBr, ' ') > 0 AND instr(s.LotBr, ':') > instr(s.LotBr, ' ')
           AND b.Sifra_Boja = CAST(substr(s.LotBr, instr(s.LotBr, ' ') + 1, instr(s.LotBr, ':') - instr(s.LotBr, ' ') - 1) AS INT)) AS ImeBoja,
       (SELECT v.ImeVelic FROM Velicina v WHERE instr(s.LotBr, ':') > 0 AND v.Sifra_Velic = CAST(substr(s.LotBr, instr(s.LotBr, ':') + 1) AS INT)) AS ImeVelic, IFNULL(k.MKProiz, '') AS MkProiz, '' AS Tekst_Kasa_AnFin, IFNULL(d.Kasa, 0) AS Kasa, IFNULL(d.Kurs, 1) AS Kurs,
       ROUND(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS Iznos,
       IFNULL(k.Nom, '') AS Nomen, IFNULL(k.ImeArt2, '') AS ImeArt2, IFNULL(NULLIF(k.ImaKomerc, 0), 1) AS ImaKomerc, IFNULL(s.POsn, 0) AS ProcOsn,
       IFNULL(k.DeklArt, '') AS DeklArt, IFNULL(k.Alt_Ime, '') AS Alt_Ime, k.DogCena AS DogCena, k.MalCena AS MalCena, k.GotCena AS GotCena, k.SpeCena AS SpeCena,
       IFNULL(k.Alt_Ime2, '') AS Alt_ime2, '' AS Ime_3, '' AS Ime_4, IFNULL(p.Ime_Podg, '') AS Ime_Podg, IFNULL(d.Ispratnica, '') AS Ispratnica,
       k.Sifra_Tar AS Sifra_Tar
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
WHERE (d.DokrID = @DokrID OR (@DokrID IS NULL AND d.Sifra_oe = @Sifra_oe AND d.Sifra_dok = @Sifra_dok AND d.Broj_dok = @Broj_Dok))
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
ORDER BY s.RBr, s.DokID;
