-- Stand-in for SQL Server: procedure sp_zal_art_od_WhmSost (the warehouse lot choice frmSelektWHMLot of
-- a-magstavr with Konfig WHMNov10, of the work orders, the processing records and the weighing
-- screens): what warehouse unit @Sifra_OE holds of article @Sifra_Art by lot, status, location, expiry
-- and SSCC, from its warehouse items (MagStavr), balances other than zero, the earliest expiry first;
-- @SamoDozvIsporaka 'D' keeps only the statuses that may be sold (KatStatus MozeProdazba 'D', or none);
-- @LotBr, the lot a work order fixes (MaskDokRabNal), keeps only that lot (empty: every lot).
SELECT m.LotBr, COALESCE(m.Sifra_KatStatus, '') AS Sifra_KatStatus, m.Lokacija, m.RokRed, SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) AS Sostojba,
       COALESCE(m.SSCC_Oznaka, '') AS SSCC_Oznaka
FROM MagStavr m LEFT JOIN KatStatus s ON s.Sifra_KatStatus = m.Sifra_KatStatus
WHERE m.Sifra_Oe_WHM = @Sifra_OE AND m.Sifra_Art = @Sifra_Art
  AND (IFNULL(@SamoDozvIsporaka, 'N') <> 'D' OR IFNULL(m.Sifra_KatStatus, '') = '' OR s.MozeProdazba = 'D')
  AND (IFNULL(@LotBr, '') = '' OR m.LotBr = @LotBr)
GROUP BY m.Lokacija, m.LotBr, m.RokRed, m.Sifra_KatStatus, m.SSCC_Oznaka
HAVING SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) <> 0
ORDER BY m.RokRed, m.LotBr, m.Lokacija;
