-- Stand-in for SQL Server: procedure sp_NerealizArtikliFakt, the ordered articles an invoice has not
-- realised, printed under it (Konfig PrikNerealizArt D: IzvMater.FakturaKalkulacija): for each order
-- the items of document @Sifra_OE/@Sifra_Dok/@Broj_Dok came from (Stavr.NarID), its lines whose
-- ordered quantity is more than all documents' items on that order and article delivered.
WITH n AS (SELECT DISTINCT CAST(s.NarID AS INTEGER) AS NarID FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
           WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok AND IFNULL(s.NarID, '') <> ''),
r AS (SELECT CAST(s.NarID AS INTEGER) AS NarID, s.Sifra_Art, SUM(s.Kolic) AS Kolic FROM Stavr s
      WHERE CAST(s.NarID AS INTEGER) IN (SELECT NarID FROM n) GROUP BY CAST(s.NarID AS INTEGER), s.Sifra_Art)
SELECT o.Sifra_nar, o.Broj_nar, t.Sifra_Art, k.ImeArt, k.EdMera, SUM(t.Kolic) AS Naracano, IFNULL(r.Kolic, 0) AS Realizirano,
       SUM(t.Kolic) - IFNULL(r.Kolic, 0) AS Nerealizirano
FROM n JOIN Naracki o ON o.NarID = n.NarID JOIN StaNaracki t ON t.NarID = n.NarID
LEFT JOIN r ON r.NarID = n.NarID AND r.Sifra_Art = t.Sifra_Art
LEFT JOIN KatArt k ON k.Sifra_Art = t.Sifra_Art
GROUP BY o.NarID, t.Sifra_Art
HAVING SUM(t.Kolic) > IFNULL(r.Kolic, 0)
ORDER BY o.Broj_nar, t.Sifra_Art;
