-- Stand-in for SQL Server: procedure sp_StavkiPoDokPoIme, the items of one material document for the
-- draft prints (Konfig fra_podr A, K or L: IzvMater.FakturaSmetka, FaktBull, FaktTorvador, FaktJugo;
-- kalk_podr's second letter A or K: DraftPLT, DraftPList): the items of @Sifra_OE/@Sifra_Dok/@Broj_Dok
-- with the columns SP_StavkiPoDok gives (the article's name, unit and commercial flag, the line
-- amount) and the header's the drafts also read from each row (client, units, order, totals), in
-- the order @Podr asks: A by the article's name, K by its code, L by its location; any other by the
-- items' order. @Sifra_Kup, when given, keeps the client's document only.
SELECT s.*, k.ImeArt AS ImeArt, k.EdMera AS SEdMera, IFNULL(k.SMatUsl, 'M') AS SMatUsl, IFNULL(k.Tezina, 0) AS Tezina,
       IFNULL(k.Alt_Sifra, '') AS Alt_Sifra, IFNULL(k.ImeArt2, '') AS ImeArt2, IFNULL(NULLIF(k.ImaKomerc, 0), 1) AS ImaKomerc,
       IFNULL(k.Nom, '') AS Nomen, IFNULL(k.DeklArt, '') AS DeklArt, IFNULL(k.Alt_Ime, '') AS Alt_Ime, IFNULL(k.Lokacija, '') AS Lokacija,
       k.Sifra_Tar AS Sifra_Tar, IFNULL(s.POsn, 0) AS ProcOsn, IFNULL(p.Ime_Podg, '') AS Ime_Podg,
       ROUND(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS Iznos,
       d.Sifra_Za, d.Sifra_Obj, d.Sifra_Pat, IFNULL(d.Identif_Br, '') AS Identif_Br, IFNULL(d.Ispratnica, '') AS Ispratnica,
       IFNULL(d.TekstPosle, '') AS TekstPosle, IFNULL(d.Rok, 0) AS Rok, IFNULL(d.KojaSmetka, '') AS KojaSmetka,
       IFNULL(d.Toc200, 0) AS Toc200, IFNULL(d.Kasa, 0) AS Kasa, IFNULL(d.KasaPoDDV, 0) AS KasaPoDDV, IFNULL(d.Marza, 0) AS Marza,
       IFNULL(d.Kurs, 1) AS Kurs, d.Sifra_OeNar, d.Sifra_Nar, d.Broj_Nar, '' AS Sifra_Oper, '' AS Sifra_Opiz,
       IFNULL(m.ImeKup, '') AS ImeKup, IFNULL(m.Adresa, '') AS Adresa, IFNULL(m.SMesto, '') AS SMesto, IFNULL(m.Posta, '') AS Posta,
       IFNULL(m.Zemja, '') AS Zemja, IFNULL(m.Ziro, '') AS Smetka, IFNULL(m.Banka, '') AS Banka,
       o.ImeOrg AS ImeOrg, IFNULL(o.OrgAdresa, '') AS OAdresa, IFNULL(o.OrgGrad, '') AS OSMesto, IFNULL(o.OrgPosta, '') AS OPosta,
       IFNULL(o.MestoIsporaka, '') AS MestoIsporaka, IFNULL(r.ImeOrg, '') AS ImePrim, '' AS ImeObj,
       IFNULL(t.NaslovDok, t.ImeDok) AS NaslovDok
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN Komint m ON m.Sifra_Kup = d.Sifra_Kup LEFT JOIN OrgEd o ON o.Sifra_OE = d.Sifra_oe LEFT JOIN OrgEd r ON r.Sifra_OE = d.Sifra_Prim
LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
ORDER BY CASE @Podr WHEN 'A' THEN k.ImeArt WHEN 'K' THEN s.Sifra_Art WHEN 'L' THEN IFNULL(k.Lokacija, '') END, s.RBr, s.DokID;
