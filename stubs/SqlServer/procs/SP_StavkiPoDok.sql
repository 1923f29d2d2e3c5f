-- Stand-in for SQL Server: procedure SP_StavkiPoDok, the items of one material document by unit,
-- type and number, in their order: the Stavr columns (BazaDokr.DodeliStavkiOdReader), the
-- article's name and unit, the header's cash discount and rate (the fiscal printers' readers) and
-- the line amount (the printed forms). @Sifra_Kup, when given, keeps the client's documents only.
SELECT s.*, k.ImeArt AS ImeArt, k.EdMera AS SEdMera, IFNULL(k.SMatUsl, 'M') AS SMatUsl, IFNULL(k.Tezina, 0) AS Tezina,
       IFNULL(k.Alt_Sifra, '') AS Alt_Sifra, '' AS ImeBoja, '' AS ImeVelic, IFNULL(k.MKProiz, '') AS MkProiz, '' AS Tekst_Kasa_AnFin, IFNULL(d.Kasa, 0) AS Kasa, IFNULL(d.Kurs, 1) AS Kurs,
       ROUND(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS Iznos
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE d.Sifra_oe = @Sifra_oe AND d.Sifra_dok = @Sifra_dok AND d.Broj_dok = @Broj_Dok
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
ORDER BY s.RBr, s.DokID;
