-- Stand-in for SQL Server: procedure sp_AnalStaAmbal (a-anal_amb, IzvMater.AnalGAmb with Analitika):
-- the packaging (KatAmb, moved on documents under its code as an article) moved with partners, one
-- row a document line of the period: what went out to the partner (Zadolz) and what came back
-- (Razdolz), @KupDob 'D' the suppliers' side; filters @Sifra_Kup, @Sifra_OE, @Sifra_Dok, @Sifra_Amb,
-- @Povratna 'D'/'N' (returnable or not), the dates and the document's salesman @Patnik.
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       d.Sifra_Kup, k.ImeKup, s.Sifra_Art AS Sifra_Amb, a.ImeAmb,
       CASE WHEN (d.VlIzl = 'I') = (IFNULL(@KupDob, 'K') <> 'D') THEN s.Kolic ELSE 0 END AS Zadolz,
       CASE WHEN (d.VlIzl = 'I') = (IFNULL(@KupDob, 'K') <> 'D') THEN 0 ELSE s.Kolic END AS Razdolz
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN KatAmb a ON a.Sifra_Amb = s.Sifra_Art
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE d.Sifra_Kup IS NOT NULL
  AND (IFNULL(@KupDob, '') NOT IN ('D', 'K') OR d.Sifra_Za = CASE WHEN @KupDob = 'D' THEN '2' ELSE '1' END)
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok)
  AND (@Sifra_Amb IS NULL OR s.Sifra_Art = @Sifra_Amb)
  AND (IFNULL(@Povratna, '') NOT IN ('D', 'N') OR IFNULL(a.Povratna, 'N') = @Povratna)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Patnik IS NULL OR d.Sifra_Pat = @Patnik)
ORDER BY d.Datum_dok, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, s.RBr;
