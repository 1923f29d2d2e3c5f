-- Stand-in for SQL Server: procedure sp_RabNal_RabCasovi_Stavki @Sifra_Oe, @Broj_RabN (IzvMater.ZalArtSoTeziniPecRabNLogo.vb
-- PecRabNLogo with Konfig zemjod D: the labour subreport under the work order on the firm's own
-- form): the labour hours booked on work order @Sifra_Oe / @Broj_RabN (RabNalIzrab): worker, day,
-- operation, hours, price of an hour and value.
SELECT i.Sifra_Rab, w.ImeRab, i.Datum, i.Operacija, i.RabCasovi, i.CenaCas, ROUND(i.RabCasovi * IFNULL(i.CenaCas, 0), 2) AS Iznos
FROM RabNal r
JOIN RabNalIzrab i ON i.RabNalID = r.RabNalID
LEFT JOIN Rabotnik w ON w.Sifra_Rab = i.Sifra_Rab
WHERE r.Sifra_oeRab = @Sifra_Oe AND r.Broj_RabN = @Broj_RabN
ORDER BY i.Datum, i.Sifra_Rab;
