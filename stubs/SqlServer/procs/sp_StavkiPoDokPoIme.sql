-- Stand-in for SQL Server: procedure sp_StavkiPoDokPoIme, the items of one material document for the
-- draft prints (Konfig FraPodr A, K or L: IzvMater.FakturaSmetka, FaktBull, FaktTorvador, FaktJugo;
-- KalkPodr's second letter A or K: DraftPLT, DraftPList): SP_StavkiPoDok's rows of
-- @Sifra_OE/@Sifra_Dok/@Broj_Dok in the order @Podr asks: A by the article's name, K by its code,
-- L by its location; any other by the items' order.
SELECT s.*, k.ImeArt AS ImeArt, k.EdMera AS SEdMera, IFNULL(k.SMatUsl, 'M') AS SMatUsl, IFNULL(k.Tezina, 0) AS Tezina,
       IFNULL(k.Alt_Sifra, '') AS Alt_Sifra, IFNULL(d.Kasa, 0) AS Kasa, IFNULL(d.Kurs, 1) AS Kurs,
       ROUND(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS Iznos,
       IFNULL(k.Nom, '') AS Nomen, IFNULL(k.ImeArt2, '') AS ImeArt2, IFNULL(s.POsn, 0) AS ProcOsn, IFNULL(k.DeklArt, '') AS DeklArt,
       IFNULL(k.Alt_Ime, '') AS Alt_Ime, IFNULL(p.Ime_Podg, '') AS Ime_Podg, IFNULL(d.Ispratnica, '') AS Ispratnica,
       IFNULL(k.Lokacija, '') AS Lokacija, k.Sifra_Tar AS Sifra_Tar
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
ORDER BY CASE @Podr WHEN 'A' THEN k.ImeArt WHEN 'K' THEN s.Sifra_Art WHEN 'L' THEN IFNULL(k.Lokacija, '') END, s.RBr, s.DokID;
