-- Stand-in for SQL Server: procedure sp_DajWhmSostZaPromSost @Sifra_Oe, @Sifra_Art,
-- @Sifra_KatStatus, @Lokac_ID (a-magpromstatus / a-magpromlokac, ObrPromStatusWHM's grid): what
-- the warehouse unit holds of the article by location, lot, expiry and status, from its warehouse
-- items; a status or location left out is not filtered on. Only balances other than zero, with the
-- article's pack size (ImaKomerc).
SELECT m.Lokacija AS Lokac_ID, m.LotBr, m.RokRed, COALESCE(k.ImaKomerc, 0) AS ImaKomerc, SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) AS Sostojba,
       COALESCE(m.Sifra_KatStatus, '') AS Sifra_KatStatus, COALESCE(s.ImeKatStatus, '') AS ImeKatStatus,
       COALESCE(m.SSCC_Oznaka, '') AS SSCC_Oznaka
FROM MagStavr m LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art
     LEFT JOIN KatStatus s ON s.Sifra_KatStatus = m.Sifra_KatStatus
WHERE m.Sifra_Oe_WHM = @Sifra_Oe AND m.Sifra_Art = @Sifra_Art
  AND (@Sifra_KatStatus IS NULL OR m.Sifra_KatStatus = @Sifra_KatStatus)
  AND (@Lokac_ID IS NULL OR m.Lokacija = @Lokac_ID)
GROUP BY m.Lokacija, m.LotBr, m.RokRed, m.Sifra_KatStatus, m.SSCC_Oznaka
HAVING SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) <> 0
ORDER BY m.Lokacija, m.LotBr;
