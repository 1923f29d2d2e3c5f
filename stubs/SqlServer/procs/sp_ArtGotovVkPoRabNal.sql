-- Stand-in for SQL Server: procedure sp_ArtGotovVkPoRabNal @Sifra_OERab, @Broj_RabN (a-devfri's button
-- cmd-odrabnal with Konfig PrevzOdRabNVoDF D): the finished articles received from production on the
-- work order (the receipts tied to it, DokRabNal, Stavr into the store) in total, with their name,
-- unit, tariff and its rate, and the average store price of the receipts.
SELECT s.Sifra_Art, k.ImeArt, k.EdMera, k.Sifra_Tar, COALESCE(t.ProcOsn, 0) AS ProcOsn, SUM(s.Kolic) AS Kolic,
    CASE WHEN SUM(s.Kolic) <> 0 THEN ROUND(SUM(s.Kolic * COALESCE(s.MagCena, 0)) / SUM(s.Kolic), 4) ELSE 0 END AS MagCena
FROM RabNal r JOIN DokRabNal l ON l.RabNalID = r.RabNalID JOIN Stavr s ON s.DokrID = l.DokrID AND s.VlIzl = 'V'
LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
WHERE r.Sifra_oeRab = @Sifra_OERab AND r.Broj_RabN = @Broj_RabN
GROUP BY s.Sifra_Art, k.ImeArt, k.EdMera, k.Sifra_Tar, t.ProcOsn
ORDER BY s.Sifra_Art;
