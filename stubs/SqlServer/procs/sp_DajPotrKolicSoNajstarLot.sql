-- Stand-in for SQL Server: procedure sp_DajPotrKolicSoNajstarLot @Sifra_OE, @Sifra_Art, @PotrKolic
-- (MaskDokRabNal.DajLotSoKolic: a requisition of a unit keeping lots, OrgEd.LotoviIma S, its rows
-- computed by the bill of material, button "po sostav"): the quantity @PotrKolic taken from the
-- article's lots in stock in the unit (MagStavr, issues, VlIzl I, counted out), oldest lot
-- first (by its first receipt's date, then its mark): per lot LotBr and Sostojba, the quantity
-- taken from it (its whole stock, the last one only what is still needed); no rows without stock.
WITH L AS (
    SELECT m.LotBr, SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) AS Zal, MIN(d.Datum_dok) AS Prv
    FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID
    WHERE m.Sifra_Oe = CAST(@Sifra_OE AS INTEGER) AND m.Sifra_Art = @Sifra_Art AND IFNULL(m.LotBr, '') <> ''
    GROUP BY m.LotBr HAVING SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) > 0),
K AS (SELECT LotBr, Zal, Prv, SUM(Zal) OVER (ORDER BY Prv, LotBr ROWS UNBOUNDED PRECEDING) - Zal AS Pred FROM L)
SELECT LotBr, MIN(Zal, @PotrKolic - Pred) AS Sostojba FROM K WHERE Pred < @PotrKolic ORDER BY Prv, LotBr;
