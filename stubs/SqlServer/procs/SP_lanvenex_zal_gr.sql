-- Stand-in for SQL Server: procedure SP_lanvenex_zal_gr @sifra_art, @gr_oe, @zaliha OUTPUT (UnvMater.NajdiZalGrp;
-- the article card of a document's item, F9 / "Kartica za komintent" in a-matdok and the order screens,
-- with Konfig def_grupa_org naming a group of units): the stock of article @sifra_art (Stavr, in V less
-- out I) over the units of group @gr_oe (SGrOrg).
SELECT COALESCE(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic WHEN s.VlIzl = 'I' THEN -s.Kolic ELSE 0 END), 0) AS zaliha
FROM Stavr s
WHERE s.Sifra_Art = @sifra_art AND s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @gr_oe);
