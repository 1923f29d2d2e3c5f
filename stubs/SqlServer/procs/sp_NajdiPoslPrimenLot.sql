-- Stand-in for SQL Server: procedure sp_NajdiPoslPrimenLot @Sifra_OE, @Sifra_Art, @Lot OUTPUT
-- (MaskDokRabNal.PredloziLot: a requisition of a unit keeping lots by row, OrgEd.LotoviIma D, with
-- Konfig PredlLotZaLokacVoTreb listing the article's location): the lot of the article's last
-- receipt into the unit (warehouse items coming in, MagStavr.VlIzl V, by the document's date and
-- then its ID); no row when none came in with a lot.
SELECT m.LotBr AS Lot
FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID
WHERE m.Sifra_Oe = CAST(@Sifra_OE AS INTEGER) AND m.Sifra_Art = @Sifra_Art AND m.VlIzl = 'V' AND IFNULL(m.LotBr, '') <> ''
ORDER BY d.Datum_dok DESC, d.DokrID DESC, m.Rbr DESC LIMIT 1;
