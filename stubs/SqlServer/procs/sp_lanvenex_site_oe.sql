-- Stand-in for SQL Server: procedure sp_lanvenex_site_oe, the stock of one article in every unit
-- (a-sostart, IzvMater.SostArt): per unit with items of @Sifra_art (Stavr), its inputs, outputs,
-- stock and the stock's value at the unit's current price (its price change saved last, RazlCeni, else
-- KatArt.Cena, with tax as the unit's OrgEd.CeniSoDanok says), else the catalog's retail price (with tax).
SELECT s.Sifra_OE, o.ImeOrg, a.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera,
       SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez, SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez,
       SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) AS Zaliha,
       COALESCE(rc.KrajnaCena, NULLIF(a.Cena, 0), IFNULL(a.MalCena, 0)) AS Cena,
       CASE WHEN COALESCE(rc.KrajnaCena, NULLIF(a.Cena, 0)) IS NULL THEN 'D' ELSE IFNULL(o.CeniSoDanok, 'D') END AS DanCena,
       ROUND(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) * COALESCE(rc.KrajnaCena, NULLIF(a.Cena, 0), IFNULL(a.MalCena, 0)), 2) AS Vrednost
FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE
LEFT JOIN RazlCeni rc ON rc.RDokID = (SELECT r.RDokID FROM RazlCeni r WHERE r.Sifra_OE = s.Sifra_OE AND r.Sifra_Art = s.Sifra_Art
          ORDER BY r.RDokID DESC LIMIT 1)
WHERE s.Sifra_Art = @Sifra_art
GROUP BY s.Sifra_OE
ORDER BY s.Sifra_OE;
