-- Stand-in for SQL Server: procedure sp_Sm_Pregl_CenProdGrupen @KoiAkcii (a-sm-cenartprod, the
-- grouped price lists' tab, print; IzvSMR.SMCenProdGrupen): the grouped sales price lists (the
-- articles' lists that share a SmCenArtProdGrupenID), one row a group: how many articles, its
-- validity, kind and state; @KoiAkcii A those valid today, N those that ended before today, S all.
SELECT p.SmCenArtProdGrupenID, MAX(p.OpisCenArtProd) AS OpisCenArtProd, MIN(p.Vazi_Od) AS Vazi_Od, MAX(p.Vazi_Do) AS Vazi_Do,
    MAX(p.TipRedAkc) AS TipRedAkc, MAX(p.SmCenArtProdAktiven) AS Aktiven, COUNT(*) AS BrArtikli
FROM SmCenArtProd p
WHERE p.SmCenArtProdGrupenID IS NOT NULL
GROUP BY p.SmCenArtProdGrupenID
HAVING @KoiAkcii = 'S' OR @KoiAkcii IS NULL
    OR (@KoiAkcii = 'A' AND date(MIN(p.Vazi_Od)) <= date('now') AND (MAX(p.Vazi_Do) IS NULL OR date(MAX(p.Vazi_Do)) >= date('now')))
    OR (@KoiAkcii = 'N' AND date(MAX(p.Vazi_Do)) < date('now'))
ORDER BY MIN(p.Vazi_Od), p.SmCenArtProdGrupenID;
