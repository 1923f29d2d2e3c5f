-- Stand-in for SQL Server: procedure sp_DajSoMagZaArt @Sifra_OE, @Sifra_Art (MaskDokRabNal: a
-- requisition for a work order of a unit keeping lots, OrgEd.LotoviIma S, a row's quantity typed:
-- the lots' dialog frmSelektLot): the article's lots in the unit with their stock, the sum of the
-- warehouse items (MagStavr, issues, VlIzl I, counted out), those still in stock.
SELECT LotBr, SUM(CASE WHEN VlIzl = 'I' THEN -Kolic ELSE Kolic END) AS Sostojba, MIN(RokRed) AS RokRed
FROM MagStavr WHERE Sifra_Oe = CAST(@Sifra_OE AS INTEGER) AND Sifra_Art = @Sifra_Art AND IFNULL(LotBr, '') <> ''
GROUP BY LotBr HAVING SUM(CASE WHEN VlIzl = 'I' THEN -Kolic ELSE Kolic END) > 0 ORDER BY LotBr;
