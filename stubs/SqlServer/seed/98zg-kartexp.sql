-- Stand-in for SQL Server, seed part: the loyalty-card export of a-matkonobj (KartKor1.txt,
-- SalKor1.txt, CenKor1.txt through bcp), in unit 71 of its own (KartExpTests).

INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (71, 'Kartici izvoz', 'M', 'M', 'N', 'N', 'Ohrid');

-- Unit 71's holders: 71000001 (card type 0008, 5 % starting discount, a second holder) added
-- 1.3.2024 and changed 20.5.2024; 71000002 without a card type added 15.2.2024; 71000003 added
-- 10.4.2023 and not changed since.
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, Adresa, Posta, Telefon, LK, Aktiven, Nov_Limit, Sifra_TipKartKor,
    Poc_Popust, ImeKor2, MaticenBr2, RegBrLK, DodadenNa, IzmenetNa)
VALUES (71, '71000001', 'Marija Kartova', 'Ohrid', 'Ilindenska 71', '6000', '046710001', '7101990455001', 'D', 3000, '0008',
        5, 'Petar Kartov', '7102990455002', 'A71001', '2024-03-01', '2024-05-20'),
       (71, '71000002', 'Stojan Novak', 'Struga', 'Prespanska 7', '6330', '046710002', '7103990455003', 'D', 0, NULL,
        0, NULL, NULL, 'A71002', '2024-02-15', NULL),
       (71, '71000003', 'Vera Stara', 'Ohrid', 'Kej 1', '6000', '046710003', '7104990455004', 'N', 1000, '0008',
        2, NULL, NULL, 'A71003', '2023-04-10', NULL);
-- 71000001's account: charged 400 on 20.5.2024, paid 150 on 25.5.2024 (a balance of 250).
INSERT INTO KartProm (Sifra_Mark, Sifra_Oe, Sifra_Kor, Sifra_Nac, Datum_Ska, Broj_Ska, Dolzi, Pobaruva, FraUpl, Sifra_Kup)
VALUES (1, 71, '71000001', 1, '2024-05-20', 7101, 400, 0, 'F', NULL),
    (1, 71, '71000001', 99, '2024-05-25', 7101, 0, 150, 'U', NULL);

-- An order to a supplier in unit 71 (a-potv_narac with Konfig rnar_oe 71, type 50 of
-- 50-prodazba.sql): order 1 of 3.6.2024 to supplier 71001, 20 kg of coffee 71001 at 20.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('71001', 'Dobavuvac 71', 'Ulica 71', 'Ohrid', '', '', 'D');
INSERT INTO KatArt (Sifra_Art, imeart, sifra_tar, Edmera, sifra_podg, Nom, malcena, Aktiven, MKProiz)
VALUES ('71001', 'Kafe 71 zrno', '002', 'kg', '000001', '', 30, 'D', 'M');
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Identif_Br, Sifra_Kup, Datum_nar, Dat_Ocek, Uces, Kasa, Rok, Stat_Nar, Toc200, DanDokCena, DanMagCena, CenaIznos, Kurs)
VALUES (71, 50, 1, '', '71001', '2024-06-03', '2024-06-10', 0, 0, 0, 'N', 400, 'N', 'N', 'N', 1);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 1, '71001', 20, 20, 20, 5, '002', 0, 'N', 'N', 'kg' FROM Naracki WHERE Sifra_oe = 71 AND Sifra_nar = 50 AND Broj_nar = 1;
