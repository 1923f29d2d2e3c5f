-- Stand-in for SQL Server: procedure SP_PodigniCenovnik, the price a client's price list gives an
-- article (UnvMater.CenaTendNajdi, which documents ask for a line's price): the stored values, the
-- article's tax rate, and Sifra_Art_Cen empty when the client has no price for it.
SELECT COALESCE(c.Cena, 0) AS cena, COALESCE(c.Popust, 0) AS Popust, COALESCE(c.SpeCena, 0) AS SpeCena,
       c.PocDatum, c.KrajDatum, COALESCE(c.Aktiven, '') AS Aktiven, c.SImeVal,
       COALESCE(c.PopustGot, 0) AS PopustGot, COALESCE(c.Sifra_Art, '') AS Sifra_Art_Cen,
       COALESCE(c.DanCeni, '') AS DanCeni, COALESCE(t.ProcOsn, 0) AS ProcOsn
FROM (SELECT 1) LEFT JOIN Cenovnik c ON c.Sifra_Kup = @Sifra_Kup AND c.Sifra_Art = @Sifra_Art
LEFT JOIN KatArt a ON a.Sifra_Art = @Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar;
