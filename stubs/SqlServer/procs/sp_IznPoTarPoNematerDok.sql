-- Stand-in for SQL Server: procedure sp_IznPoTarPoNematerDok @DokrID, @ImaDanok (obrKniz.NapraviGStav
-- for a non-material document, TipDok DaliMater N): the amounts of its items per tax rate (POsn)
-- in the columns of sp_IznPoTarPoDok; services have no stock, so the stock and purchase values are 0.
SELECT POsn, ROUND(SUM(Neto), 2) AS Dok_NetoBezDDV,
       CASE WHEN @ImaDanok = 'N' THEN 0 ELSE ROUND(SUM(Neto * POsn / 100.0), 2) END AS Dok_DDV,
       ROUND(SUM(Rabat), 2) AS Dok_Rabat, ROUND(SUM(Neto + Rabat), 2) AS DokNeto_PredRabat,
       ROUND(SUM(Neto * POsn / 100.0), 2) AS DokDDV_Malo,
       ROUND(SUM(Mag), 2) AS Mag_Neto, ROUND(SUM(Mag * POsn / 100.0), 2) AS Mag_DDV,
       ROUND(SUM(Mag), 2) + ROUND(SUM(Mag * POsn / 100.0), 2) AS Mag_SoDDV, ROUND(SUM(Nab), 2) AS Mag_Nab
FROM (SELECT IFNULL(s.POsn, 0) AS POsn,
             IFNULL(s.Kolic, 0) * COALESCE(NULLIF(s.DokCena, 0), s.Cena, 0) * (1 - IFNULL(s.Uces, 0) / 100.0)
                 / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) AS Neto,
             IFNULL(s.Kolic, 0) * COALESCE(NULLIF(s.DokCena, 0), s.Cena, 0) * IFNULL(s.Uces, 0) / 100.0
                 / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) AS Rabat,
             0 AS Mag,
             0 AS Nab
      FROM Stavr s WHERE s.DokrID = @DokrID)
GROUP BY POsn
ORDER BY POsn DESC;
