-- Stand-in for SQL Server: procedure sp_Citaj_PopisVk @IDPopis (a-rpopis): the counted quantity
-- of each article over all sheets of the count into the session's temporary table ##TmpLPop,
-- which sp_Citaj_PopZal reads and the screen drops; with Konfig daliboivel 'D' (stock by colour and
-- size) each colour and size of an article apart, otherwise both blank.
DROP TABLE IF EXISTS temp.[##TmpLPop];
CREATE TEMP TABLE [##TmpLPop] AS
SELECT Sifra_art AS Sifra_Art, IFNULL(KontrSer, '') AS KontrSer, Boja AS Sifra_Boja, Velic AS Sifra_Velic, SUM(Popis) AS Popis
FROM (SELECT l.*, CASE WHEN p.daliboivel = 'D' THEN IFNULL(l.Sifra_Boja, '') ELSE '' END AS Boja,
             CASE WHEN p.daliboivel = 'D' THEN IFNULL(l.Sifra_Velic, '') ELSE '' END AS Velic
      FROM LPopis l LEFT JOIN (SELECT daliboivel FROM Konfig LIMIT 1) p
      WHERE l.IDPopis = @IDPopis)
GROUP BY Sifra_art, IFNULL(KontrSer, ''), Boja, Velic;
