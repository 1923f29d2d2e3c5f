-- Stand-in for SQL Server: procedure sp_lanvenex_site_oe, the stock of one article in every unit
-- (a-sostart, IzvMater.SostArt): per unit with items of @Sifra_art (Stavr), its inputs, outputs,
-- stock and the stock's value at the catalog's retail price (DanCena 'D': with tax).
SELECT s.Sifra_OE, o.ImeOrg, a.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera,
       SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez, SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez,
       SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) AS Zaliha, IFNULL(a.MalCena, 0) AS Cena, 'D' AS DanCena,
       ROUND(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) * IFNULL(a.MalCena, 0), 2) AS Vrednost
FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE
WHERE s.Sifra_Art = @Sifra_art
GROUP BY s.Sifra_OE
ORDER BY s.Sifra_OE;
