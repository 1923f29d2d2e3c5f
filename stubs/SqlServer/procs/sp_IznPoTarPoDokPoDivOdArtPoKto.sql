-- Stand-in for SQL Server: procedure sp_IznPoTarPoDokPoDivOdArtPoKto @DokrID, @ImaDanok (obrKniz.
-- NajdiDivPoArtPoKto; a-azurdok, the automatic posting of a document whose articles are of more than
-- one division under an AvtKont rule that posts by the articles' accounts, Po_Art_Kto D): the amounts
-- of sp_IznPoTarPoDokPoDivOdArt per division of the articles (KatArt Sifra_Div, empty for none),
-- article account (KatArt Kto_Anal) and tax rate (POsn).
SELECT Sifra_Div, Kto_Anal, POsn, ROUND(SUM(Neto), 2) AS Dok_NetoBezDDV,
       CASE WHEN @ImaDanok = 'N' THEN 0 ELSE ROUND(SUM(Neto * POsn / 100.0), 2) END AS Dok_DDV,
       ROUND(SUM(Rabat), 2) AS Dok_Rabat, ROUND(SUM(Neto + Rabat), 2) AS DokNeto_PredRabat,
       ROUND(SUM(Neto * POsn / 100.0), 2) AS DokDDV_Malo,
       ROUND(SUM(Mag), 2) AS Mag_Neto, ROUND(SUM(Mag * POsn / 100.0), 2) AS Mag_DDV,
       ROUND(SUM(Mag), 2) + ROUND(SUM(Mag * POsn / 100.0), 2) AS Mag_SoDDV, ROUND(SUM(Nab), 2) AS Mag_Nab
FROM (SELECT IFNULL(CAST(a.Sifra_Div AS TEXT), '') AS Sifra_Div, IFNULL(s.POsn, 0) AS POsn, IFNULL(a.Kto_Anal, '') AS Kto_Anal,
             IFNULL(s.Kolic, 0) * COALESCE(NULLIF(s.DokCena, 0), s.Cena, 0) * (1 - IFNULL(s.Uces, 0) / 100.0)
                 / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) AS Neto,
             IFNULL(s.Kolic, 0) * COALESCE(NULLIF(s.DokCena, 0), s.Cena, 0) * IFNULL(s.Uces, 0) / 100.0
                 / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) AS Rabat,
             IFNULL(s.Kolic, 0) * IFNULL(s.MagCena, 0) / (CASE WHEN s.DanMagCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) AS Mag,
             IFNULL(s.Kolic, 0) * IFNULL(s.NabCena, 0) AS Nab
      FROM Stavr s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art WHERE s.DokrID = @DokrID)
GROUP BY Sifra_Div, Kto_Anal, POsn
ORDER BY Sifra_Div, Kto_Anal, POsn DESC;
