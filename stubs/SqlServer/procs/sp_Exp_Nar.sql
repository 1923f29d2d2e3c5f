-- Stand-in for SQL Server: procedure sp_Exp_Nar @Sifra_OE, @Sifra_Nar, @Broj_Nar (a-anal_naracki's list, a
-- click on an order in a site of Konfig expnarexcel 'D', "x-excel": IzvExportDok.ExpNar, which saves
-- it as an Excel workbook): the order's items (StaNaracki of the Naracki row) with the article's
-- code, barcode, name and unit, the quantity, price and value, for the client of the order.
SELECT n.Sifra_oe AS Sifra_OE, n.Sifra_nar AS Sifra_Nar, n.Broj_nar AS Broj_Nar, n.Datum_nar AS Datum_Nar,
       n.Sifra_Kup, k.ImeKup, s.RBr, s.Sifra_Art, a.Nom, COALESCE(NULLIF(s.ImeMat, ''), a.ImeArt) AS ImeArt,
       COALESCE(NULLIF(s.EdMera, ''), a.EdMera) AS EdMera, s.Kolic, s.DokCena AS Cena,
       ROUND(s.Kolic * s.DokCena * (1 - COALESCE(s.Uces, 0) / 100.0), 2) AS Iznos
FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
WHERE n.Sifra_oe = @Sifra_OE AND n.Sifra_nar = @Sifra_Nar AND n.Broj_nar = @Broj_Nar
ORDER BY s.RBr, s.StaNarID;
