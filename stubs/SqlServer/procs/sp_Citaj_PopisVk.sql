-- Stand-in for SQL Server: procedure sp_Citaj_PopisVk @IDPopis (a-rpopis): the counted quantity
-- of each article over all sheets of the count into the session's temporary table ##TmpLPop,
-- which sp_Citaj_PopZal reads and the screen drops.
DROP TABLE IF EXISTS temp.[##TmpLPop];
CREATE TEMP TABLE [##TmpLPop] AS
SELECT Sifra_art AS Sifra_Art, IFNULL(KontrSer, '') AS KontrSer, SUM(Popis) AS Popis
FROM LPopis WHERE IDPopis = @IDPopis
GROUP BY Sifra_art, IFNULL(KontrSer, '');
