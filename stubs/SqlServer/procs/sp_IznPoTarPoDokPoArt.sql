-- Stand-in for SQL Server: procedure sp_IznPoTarPoDokPoArt @DokrID, @ImaDanok (obrKniz.NapraviGStav
-- when a rule posts by the articles' accounts, AvtKont Po_Art_Kto D): the amounts of
-- sp_IznPoTarPoDok per tax rate (POsn) and article account (KatArt Kto_Anal).
SELECT POsn, Kto_Anal, ROUND(SUM(Neto), 2) AS Dok_NetoBezDDV,
       CASE WHEN @ImaDanok = 'N' THEN 0 ELSE ROUND(SUM(Neto * POsn / 100.0), 2) END AS Dok_DDV,
       ROUND(SUM(Rabat), 2) AS Dok_Rabat, ROUND(SUM(Neto + Rabat), 2) AS DokNeto_PredRabat,
       ROUND(SUM(Neto * POsn / 100.0), 2) AS DokDDV_Malo,
       ROUND(SUM(Mag), 2) AS Mag_Neto, ROUND(SUM(Mag * POsn / 100.0), 2) AS Mag_DDV,
       ROUND(SUM(Mag), 2) + ROUND(SUM(Mag * POsn / 100.0), 2) AS Mag_SoDDV, ROUND(SUM(Nab), 2) AS Mag_Nab
FROM (SELECT IFNULL(s.POsn, 0) AS POsn, IFNULL(k.Kto_Anal, '') AS Kto_Anal,
             IFNULL(s.Kolic, 0) * COALESCE(NULLIF(s.DokCena, 0), s.Cena, 0) * (1 - IFNULL(s.Uces, 0) / 100.0)
                 / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) AS Neto,
             IFNULL(s.Kolic, 0) * COALESCE(NULLIF(s.DokCena, 0), s.Cena, 0) * IFNULL(s.Uces, 0) / 100.0
                 / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) AS Rabat,
             IFNULL(s.Kolic, 0) * IFNULL(s.MagCena, 0) / (CASE WHEN s.DanMagCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) AS Mag,
             IFNULL(s.Kolic, 0) * IFNULL(s.NabCena, 0) AS Nab
      FROM Stavr s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art WHERE s.DokrID = @DokrID)
GROUP BY POsn, Kto_Anal
ORDER BY POsn DESC, Kto_Anal;
