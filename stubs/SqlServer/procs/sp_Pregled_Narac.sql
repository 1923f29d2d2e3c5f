-- Stand-in for SQL Server: procedure sp_Pregled_Narac, the analytics of orders (a-anal_naracki,
-- IzvMater.AnalNaracki): one row per stored order (Naracki, items in StaNaracki) with its type,
-- client, quantity, value without tax after the items' discount (a price with tax, DanDokCena 'D',
-- taken apart), tax, value with tax and whether it
-- is realised. Filters: order type, unit (@Sifra_OE, or the list @KoiOE), number and date ranges,
-- client, object, direction of the type (@VlIzl), agent, delivery dates, and @Realiz (D realised,
-- N open, S all).
SELECT n.Sifra_oe AS Sifra_OE, n.Sifra_nar AS Sifra_Nar, t.ImeNar, n.Broj_nar AS Broj_Nar, n.Datum_nar AS Datum_Nar,
       n.Sifra_Kup, k.ImeKup, k.SMesto, n.Dat_Isporaka, IFNULL(n.Realiziran, 'N') AS Realiziran,
       SUM(IFNULL(s.Kolic, 0)) AS Kolic,
       ROUND(SUM(IFNULL(s.Kolic, 0) * IFNULL(s.DokCena, 0) * (1 - IFNULL(s.Uces, 0) / 100.0) / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END)), 2) AS Iznos,
       ROUND(SUM(IFNULL(s.Kolic, 0) * IFNULL(s.DokCena, 0) * (1 - IFNULL(s.Uces, 0) / 100.0) / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) * IFNULL(s.POsn, 0) / 100.0), 2) AS Danok,
       ROUND(SUM(IFNULL(s.Kolic, 0) * IFNULL(s.DokCena, 0) * (1 - IFNULL(s.Uces, 0) / 100.0) / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) * (1 + IFNULL(s.POsn, 0) / 100.0)), 2) AS IznosSoDanok
FROM Naracki n
LEFT JOIN StaNaracki s ON s.NarID = n.NarID
LEFT JOIN TipNarac t ON t.Sifra_Nar = n.Sifra_nar
LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
WHERE (@Sifra_Nar IS NULL OR n.Sifra_nar = @Sifra_Nar)
  AND (@Sifra_OE IS NULL OR n.Sifra_oe = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || n.Sifra_oe || ',%')
  AND (@Broj_Nar_Od IS NULL OR n.Broj_nar >= @Broj_Nar_Od) AND (@Broj_Nar_Do IS NULL OR n.Broj_nar <= @Broj_Nar_Do)
  AND (@Datum_Nar_Od IS NULL OR n.Datum_nar >= date(@Datum_Nar_Od)) AND (@Datum_Nar_Do IS NULL OR n.Datum_nar < date(@Datum_Nar_Do, '+1 day'))
  AND (@Datum_Ispor_Od IS NULL OR n.Dat_Isporaka >= date(@Datum_Ispor_Od)) AND (@Datum_Ispor_Do IS NULL OR n.Dat_Isporaka < date(@Datum_Ispor_Do, '+1 day'))
  AND (@Sifra_Kup IS NULL OR n.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Obj IS NULL OR n.Sifra_Obj = @Sifra_Obj)
  AND (@VlIzl IS NULL OR t.VlIzl = @VlIzl) AND (@Sifra_Pat IS NULL OR n.Sifra_Pat = @Sifra_Pat)
  AND (@Realiz IS NULL OR @Realiz = 'S' OR IFNULL(n.Realiziran, 'N') = @Realiz)
GROUP BY n.NarID
ORDER BY n.Datum_nar, n.Sifra_nar, n.Broj_nar;
