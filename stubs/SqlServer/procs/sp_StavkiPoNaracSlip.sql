-- Stand-in for SQL Server: procedure sp_StavkiPoNaracSlip @Sifra_OE, @Sifra_Nar, @Broj_Nar
-- (IzvMater.ReceivingSlip, a-naracka_scan's receiving slip): the order's buyer and day, then its
-- items in their order with the article's name, unit, barcode and the quantity ordered, a column
-- left for the quantity received.
SELECT n.Broj_nar AS Broj_Nar, n.Datum_nar AS Datum_Nar, COALESCE(n.Sifra_Kup, '') AS Sifra_Kup, COALESCE(m.ImeKup, '') AS ImeKup,
       s.RBr AS RBr, s.Sifra_Art AS Sifra_Art, COALESCE(NULLIF(s.ImeMat, ''), k.ImeArt, '') AS ImeArt,
       COALESCE(NULLIF(s.EdMera, ''), k.EdMera, '') AS EdMera, COALESCE(k.Nom, '') AS Nom, s.Kolic AS Kolic, '' AS Primeno
FROM Naracki n
JOIN StaNaracki s ON s.NarID = n.NarID
LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Komint m ON m.Sifra_Kup = n.Sifra_Kup
WHERE n.Sifra_oe = @Sifra_OE AND n.Sifra_nar = @Sifra_Nar AND n.Broj_nar = @Broj_Nar
ORDER BY s.RBr;
