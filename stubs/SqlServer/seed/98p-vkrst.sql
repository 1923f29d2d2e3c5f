-- The crossed sales' division filters (VkrstTests): buyer 000053 is of buyer division
-- (Kdrugo1) 945; unit 53 sold it 2 l of juice 002001 at 40 and buyer 000001 (no division) 1 kg of
-- sugar 001002 at 60 on 2023-06-15 (type 110); the unit and the year keep them out of other rows.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (53, 'Prodazba Sever', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, Kdrugo1)
VALUES ('000053', 'Kupuvac Oznaka', 'Ulica 53', 'Skopje', '', '', 'D', 945);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (53, 110, 1, 'I', '1', '2023-06-15', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 53, 110, 1, i.RBr, d.Datum_dok, i.Art, i.Kup, 'I', i.Kolic, i.Cena, i.Cena, i.Cena, i.Cena, i.POsn, i.PTar, 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS RBr, '002001' AS Art, 2 AS Kolic, 40 AS Cena, 18 AS POsn, '001' AS PTar, '000053' AS Kup
                  UNION ALL SELECT 2, '001002', 1, 60, 5, '002', '000001') i
WHERE d.Sifra_oe = 53 AND d.Sifra_dok = 110 AND d.Broj_dok = 1;
