-- Stand-in for SQL Server: procedure sp_WhmSost_ArtLot @Sifra_OE, @Sifra_Art, @LotBr (a-treb-proiz
-- with Konfig RabNOELotNeVlezi naming the unit: the work order's raw material and lot,
-- MaskDokRabNal.NajdiSeZaArt_Lot): the lot's stock in the unit (the sum of its warehouse items,
-- MagStavr), its best-before and status, with the article's name and unit.
SELECT m.LotBr, SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) AS Sostojba, MIN(m.RokRed) AS RokRed, IFNULL(MIN(m.Sifra_KatStatus), '1') AS Sifra_KatStatus,
       k.ImeArt AS ImeArt, k.EdMera AS EdMera
FROM MagStavr m LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art
WHERE m.Sifra_Oe = CAST(@Sifra_OE AS INTEGER) AND m.Sifra_Art = @Sifra_Art AND m.LotBr = @LotBr
GROUP BY m.LotBr, k.ImeArt, k.EdMera;
