-- Stand-in for SQL Server: procedure SP_SM_PodatArt, an article's data for price work
-- (a-sm-cenartprod, UnvSM.NajdiArtPodat): name, unit, tariff and its rate, purchase price, the
-- regular and promotional sales prices valid today (else the article's price) and its stock.
-- @sifra_oe is named only: the prices (SmCenArtProd) are the same in every unit here, ZalihaCela is
-- the whole stock of all units, as its name says, and the price screen sends unit 1 always.
SELECT k.ImeArt AS imeart, k.EdMera AS edmera, k.Sifra_Tar AS sifra_tar, COALESCE(k.Nabavna, 0) AS NabCena,
    COALESCE((SELECT p.CenaProd FROM SmCenArtProd p WHERE p.Sifra_Art = k.Sifra_Art AND p.TipRedAkc = 'R' AND p.SmCenArtProdAktiven = 'D'
              AND date(p.Vazi_Od) <= date('now') AND date(p.Vazi_Do) >= date('now') ORDER BY p.Vazi_Od DESC LIMIT 1), k.Cena, 0) AS RedovnaProd,
    COALESCE((SELECT p.CenaProd FROM SmCenArtProd p WHERE p.Sifra_Art = k.Sifra_Art AND p.TipRedAkc = 'A' AND p.SmCenArtProdAktiven = 'D'
              AND date(p.Vazi_Od) <= date('now') AND date(p.Vazi_Do) >= date('now') ORDER BY p.Vazi_Od DESC LIMIT 1), 0) AS AkcCena,
    0 AS SpeCena, COALESCE(t.ProcOsn, 0) AS ProcOsn,
    COALESCE((SELECT SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art), 0) AS ZalihaCela, 0 AS CarProcKata
FROM KatArt k LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar WHERE k.Sifra_Art = @sifra_art;
