-- Stand-in for SQL Server: procedure sp_StavkiPoNaracSoZal @Sifra_OE, @Sifra_Nar, @Broj_Nar
-- (IzvMater.PickingList: a-naracka_scan's picking and packing lists and price form): the order's
-- items in their order with the article's name, unit, barcode, the location to pick from, the
-- quantity and price ordered, and the unit's stock of the article (its items in Stavr: in minus
-- out).
SELECT s.RBr AS RBr, s.Sifra_Art AS Sifra_Art, COALESCE(NULLIF(s.ImeMat, ''), k.ImeArt, '') AS ImeArt,
       COALESCE(NULLIF(s.EdMera, ''), k.EdMera, '') AS EdMera, COALESCE(k.Nom, '') AS Nom, COALESCE(s.Lokacija, '') AS Lokacija,
       s.Kolic AS Kolic, s.DokCena AS Cena,
       (SELECT IFNULL(SUM(CASE WHEN z.VlIzl = 'V' THEN z.Kolic ELSE -z.Kolic END), 0) FROM Stavr z
        WHERE z.Sifra_OE = n.Sifra_oe AND z.Sifra_Art = s.Sifra_Art) AS Zaliha
FROM Naracki n
JOIN StaNaracki s ON s.NarID = n.NarID
LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE n.Sifra_oe = @Sifra_OE AND n.Sifra_nar = @Sifra_Nar AND n.Broj_nar = @Broj_Nar
ORDER BY s.RBr;
