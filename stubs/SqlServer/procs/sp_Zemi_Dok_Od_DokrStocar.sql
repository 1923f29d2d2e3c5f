-- Stand-in for SQL Server: procedure sp_Zemi_Dok_Od_DokrStocar @Sifra_Oe, @Sifra_Dok, @Broj_Dok
-- (IzvMater.DokStocarIzvLocalXML.vb IzvDokStocar; a-vnes-dokr-stocar, confirm and print): the livestock document
-- @Sifra_Oe / @Sifra_Dok / @Broj_Dok (every one when a key is NULL): its header (Dokr) and its animals
-- (DokrStocar): kind, cost centre and division with their names, tag, head count, weight, price and
-- value, breed, the parents' tags and the day.
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, t.ImeDok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       s.Tip, s.VlIzl, s.Sifra_TrosM, m.ImeTrosM, s.Sifra_Div, v.ImeDiv, s.Rbr, s.BrMarkica, s.Broj, s.Tezina, s.Cena,
       ROUND(IFNULL(s.Tezina, 0) * IFNULL(s.Cena, 0), 2) AS Iznos, s.Sif_Rasa, r.ImeRasa, s.BrMarkicaMajka, s.BrMarkicaTatko, s.Datum
FROM Dokr d
JOIN DokrStocar s ON s.DokrID = d.DokrID
LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok LEFT JOIN TrosokMesto m ON m.Sifra_TrosM = s.Sifra_TrosM
LEFT JOIN Divizii v ON v.Sifra_Div = s.Sifra_Div LEFT JOIN Rasa r ON r.Sif_Rasa = s.Sif_Rasa
WHERE (@Sifra_Oe IS NULL OR d.Sifra_oe = @Sifra_Oe) AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok)
  AND (@Broj_Dok IS NULL OR d.Broj_dok = @Broj_Dok)
ORDER BY d.Sifra_oe, d.Sifra_dok, d.Broj_dok, s.Rbr;
