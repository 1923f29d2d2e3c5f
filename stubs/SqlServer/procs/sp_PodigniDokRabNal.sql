-- Stand-in for SQL Server: procedure sp_PodigniDokRabNal (a-otv-rabnal with Konfig RabNSamo1Art D,
-- MaskRabN.ProveriStavki: a saved work order's single article may change only while no document belongs
-- to it): the requisitions and receipts of work order @RabNalID (DokRabNal), by their document.
SELECT r.DokrID, r.RabNalID, r.Sifra_Oe, r.Datum_Dok, r.Tip_RabStav, d.Sifra_dok, d.Broj_dok
FROM DokRabNal r LEFT JOIN Dokr d ON d.DokrID = r.DokrID
WHERE r.RabNalID = @RabNalID ORDER BY r.Datum_Dok, r.DokrID;
