-- Stand-in for SQL Server: procedure sp_IznPoTarPoDokZbPoDivOdArt @DokrZbID, @ImaDanok
-- (obrKniz.NajdiDivPoArt for a summary document whose documents' articles are of more than one
-- division): sp_IznPoTarPoDokPoDivOdArt over all the documents the summary gathers (DokrZbSta).
SELECT Sifra_Div, POsn, ROUND(SUM(Neto), 2) AS Dok_NetoBezDDV,
       CASE WHEN @ImaDanok = 'N' THEN 0 ELSE ROUND(SUM(Neto * POsn / 100.0), 2) END AS Dok_DDV,
       ROUND(SUM(Rabat), 2) AS Dok_Rabat, ROUND(SUM(Neto + Rabat), 2) AS DokNeto_PredRabat,
       ROUND(SUM(Neto * POsn / 100.0), 2) AS DokDDV_Malo,
       ROUND(SUM(Mag), 2) AS Mag_Neto, ROUND(SUM(Mag * POsn / 100.0), 2) AS Mag_DDV,
       ROUND(SUM(Mag), 2) + ROUND(SUM(Mag * POsn / 100.0), 2) AS Mag_SoDDV, ROUND(SUM(Nab), 2) AS Mag_Nab
FROM (SELECT IFNULL(CAST(a.Sifra_Div AS TEXT), '') AS Sifra_Div, IFNULL(s.POsn, 0) AS POsn,
             IFNULL(s.Kolic, 0) * COALESCE(NULLIF(s.DokCena, 0), s.Cena, 0) * (1 - IFNULL(s.Uces, 0) / 100.0)
                 / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) AS Neto,
             IFNULL(s.Kolic, 0) * COALESCE(NULLIF(s.DokCena, 0), s.Cena, 0) * IFNULL(s.Uces, 0) / 100.0
                 / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) AS Rabat,
             IFNULL(s.Kolic, 0) * IFNULL(s.MagCena, 0) / (CASE WHEN s.DanMagCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) AS Mag,
             IFNULL(s.Kolic, 0) * IFNULL(s.NabCena, 0) AS Nab
      FROM DokrZb z JOIN DokrZbSta c ON c.Sifra_OE = z.Sifra_OE AND c.Sifra_Dok = z.Sifra_Dok AND c.Broj_Dok = z.Broj_Dok
      JOIN Stavr s ON s.DokrID = c.DokrID LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art WHERE z.DokrZbID = @DokrZbID)
GROUP BY Sifra_Div, POsn
ORDER BY Sifra_Div, POsn DESC;
