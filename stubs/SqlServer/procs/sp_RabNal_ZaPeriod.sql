-- Stand-in for SQL Server: procedure sp_RabNal_ZaPeriod (IzvMater.PecRabNalZap.vb PecRabNalPeriod; a-pec_rnal_per,
-- the work order for a period): what production used and made between @Datum_Od and @Datum_Do, from
-- the stored document items (Stavr): the materials (Vid R) of the document types of the list
-- @TipDok_Repro in unit @Sifra_OERepro, the finished goods (Vid G) of the types @TipDok_Gotov in unit
-- @Sifra_OEGotov and the waste (Vid S) of the types @TipDok_Skart in unit @Sifra_OESkart, per article:
-- quantity, average price and value, with the tariff's tax when @SoDanok is D.
WITH d AS (
    SELECT 'R' AS Vid, s.* FROM Stavr s
    WHERE s.Sifra_OE = @Sifra_OERepro AND ',' || REPLACE(@TipDok_Repro, ' ', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%'
    UNION ALL
    SELECT 'G', s.* FROM Stavr s
    WHERE s.Sifra_OE = @Sifra_OEGotov AND ',' || REPLACE(@TipDok_Gotov, ' ', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%'
    UNION ALL
    SELECT 'S', s.* FROM Stavr s
    WHERE s.Sifra_OE = @Sifra_OESkart AND ',' || REPLACE(@TipDok_Skart, ' ', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
SELECT d.Vid, d.Sifra_Art, a.ImeArt, a.EdMera, SUM(d.Kolic) AS Kolic,
       ROUND(SUM(d.Kolic * d.Cena) / NULLIF(SUM(d.Kolic), 0), 4) AS Cena,
       ROUND(SUM(d.Kolic * d.Cena * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(d.POsn, 0) / 100.0 ELSE 1 END), 2) AS Iznos
FROM d LEFT JOIN KatArt a ON a.Sifra_Art = d.Sifra_Art
WHERE d.Datum_Dok >= date(@Datum_Od) AND d.Datum_Dok < date(@Datum_Do, '+1 day')
GROUP BY d.Vid, d.Sifra_Art
ORDER BY CASE d.Vid WHEN 'R' THEN 1 WHEN 'G' THEN 2 ELSE 3 END, d.Sifra_Art;
