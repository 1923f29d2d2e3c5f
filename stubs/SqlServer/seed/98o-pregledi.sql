-- The invoices bought by card holders (a-kart_preglfakt, sp_PreglFakturi_Korisnici): unit 52 sold
-- buyer 000001 2 kg of flour 001001 at 55 on 2026-12-10 (type 10, number 1) on the card of holder
-- 00005201; the unit keeps it out of the other areas' rows.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (52, 'Klub prodazba', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor)
VALUES (52, '00005201', 'Marko Stojanov', 'Skopje', '0101985455002', 'D', 5000, '000001', '0008');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc, Sifra_Kor)
VALUES (52, 10, 1, 'I', '1', '000001', '2026-12-10', 'N', 0, '00005201');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT DokrID, 52, 10, 1, 1, Datum_dok, '001001', '000001', 'I', 2, 55, 55, 38.5, 38.5, 18, '002', 0, 'N'
FROM Dokr WHERE Sifra_oe = 52 AND Sifra_dok = 10 AND Broj_dok = 1;
