-- Stand-in for SQL Server: procedure SP_NabCenaOdKatArt @sifra_art, @NabCenaSoDDV OUTPUT, @NabCenaBezDDV
-- OUTPUT (UnvMater.DajNabCenaOdKatArt; the requisition by minimum/maximum stock, UnvNarForm, with
-- Konfig nar_form_avt_minmaxopt): the article's purchase price from the catalogue (KatArt.Nabavna)
-- without and with its tariff's tax (Tarifi.ProcOsn); return status 1 for an unknown article.
SELECT MAX(a.Nabavna) AS NabCenaBezDDV,
       MAX(ROUND(a.Nabavna * (1 + COALESCE(t.ProcOsn, 0) / 100.0), 4)) AS NabCenaSoDDV,
       CASE WHEN COUNT(a.Sifra_Art) = 0 THEN 1 ELSE 0 END AS RETURN_VALUE
FROM KatArt a LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE a.Sifra_Art = @sifra_art;
