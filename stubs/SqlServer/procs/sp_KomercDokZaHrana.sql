-- Stand-in for SQL Server: procedure sp_KomercDokZaHrana, the items of the commercial document for food
-- of animal origin (IzvMater.KomercDokHrana: a-ispfakt "Kom dok hrana" with Konfig
-- komdok_hrana_odmapec D, a-pregl-zbdok "Pec komdok hrana", a-matdok's print): the items of document
-- @Sifra_OE/@Sifra_Dok/@Broj_Dok, or of the delivery notes a collective invoice of those keys gathers
-- (DokrZbSta), per article and batch: quantity, net weight (KatArt.Tezina a unit; for kg the quantity)
-- and the batch by @TipSledlivost: W the warehouse items' lots (MagStavr.LotBr), K the items' control
-- series (Stavr.KontrSer), otherwise the items' lot (Stavr.LotBr).
WITH d AS (SELECT DokrID FROM Dokr WHERE Sifra_oe = @Sifra_OE AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok
           UNION SELECT DokrID FROM DokrZbSta WHERE Sifra_OE = @Sifra_OE AND Sifra_Dok = @Sifra_Dok AND Broj_Dok = @Broj_Dok),
s AS (SELECT s.Sifra_Art, s.Kolic, s.RBr, s.DokID,
             IFNULL(CASE @TipSledlivost WHEN 'W' THEN (SELECT group_concat(DISTINCT m.LotBr) FROM MagStavr m
                                                       WHERE m.DokrID = s.DokrID AND m.Rbr = s.RBr AND m.Sifra_Art = s.Sifra_Art)
                                        WHEN 'K' THEN s.KontrSer ELSE s.LotBr END, '') AS Lot
      FROM Stavr s WHERE s.DokrID IN (SELECT DokrID FROM d))
SELECT s.Sifra_Art, k.ImeArt, k.EdMera, s.Lot, SUM(s.Kolic) AS Kolic,
       ROUND(SUM(s.Kolic) * CASE WHEN lower(IFNULL(k.EdMera, '')) = 'kg' THEN 1 ELSE IFNULL(k.Tezina, 0) END, 3) AS Tezina
FROM s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
GROUP BY s.Sifra_Art, s.Lot
ORDER BY MIN(s.DokID);
