-- Seed of the stand-in SQL Server: unit 32's rows for the report options
-- tests (ParamOpc15Tests).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (32, 'Parametri 32', 'G', 'M', 'N', 'N', 'Skopje');
-- Salesmen 32 (in salesmen's group P32) and 33; buyers 003201 and 003202.
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (32, 'Patnik 32', 'D'), (33, 'Patnik 33', 'D');
INSERT INTO GrPat (Sif_GrPat, Ime_GrPat) VALUES ('P32', 'Patnici 32');
INSERT INTO SGrPat (Sif_GrPat, Sifra_Pat) VALUES ('P32', 32);
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Aktiven, Sifra_Pat) VALUES
    ('003201', 'Kupuvac 3201', 'Ulica 32', 'Skopje', 'D', '32'), ('003202', 'Kupuvac 3202', 'Ulica 32', 'Skopje', 'D', '33');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('032001', 'Artikal 3201', 'kom', '002', '000001', 'M', 'D', 'D', 1, 10, 10, 10, 10, 10, 10),
       ('032002', 'Artikal 3202', 'kom', '002', '000001', 'M', 'D', 'D', 1, 10, 10, 10, 10, 10, 10);
-- a-anal_naracki (Konfig AN_LimitPoDiv D): unit 32's orders 55/3201 of 003201 by salesman 32 (3 x 032001
-- at 100) and 55/3202 of 003202 by salesman 33 (1 x 032002 at 50), both of 10.3.2032.
INSERT INTO Naracki (NarID, Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Sifra_Pat) VALUES
    (3201, 32, 55, 3201, '003201', '2032-03-10', 32), (3202, 32, 55, 3202, '003202', '2032-03-10', 33);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, POsn) VALUES (3201, 1, '032001', 3, 100, 0), (3202, 1, '032002', 1, 50, 0);
-- a-prodsovrat, March 2032: invoice 32/10/3201 to 003201 by salesman 32 (10 x 032001 at 10, 2 returned
-- on 32/10/3202), invoice 32/10/3203 to 003202 by salesman 33 (5 x 032002 at 20).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Datum_dok, DanDokCena)
VALUES (32, 10, 3201, 'I', '1', '003201', '32', '2032-03-05', 'N'), (32, 10, 3202, 'I', '1', '003201', '32', '2032-03-06', 'N'),
       (32, 10, 3203, 'I', '1', '003202', '33', '2032-03-07', 'N');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, DanDokCena)
SELECT DokrID, 32, '10', Broj_dok, 1, Datum_dok, CASE Broj_dok WHEN 3203 THEN '032002' ELSE '032001' END, Sifra_Kup, 'I',
       CASE Broj_dok WHEN 3201 THEN 10 WHEN 3202 THEN -2 ELSE 5 END, CASE Broj_dok WHEN 3203 THEN 20 ELSE 10 END,
       CASE Broj_dok WHEN 3203 THEN 20 ELSE 10 END, 5, 5, 'N'
FROM Dokr WHERE Sifra_oe = 32 AND Sifra_dok = 10;
-- a-pregl_kor: unit 32's card holders 00003201 (joined 1.1.2032, born 14.7.1990) and 00003202 (joined
-- 15.6.2032, born 3.2.1985).
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor, DodadenNa, Datum_Rag)
VALUES (32, '00003201', 'Clen 3201', 'Skopje', '3201990455032', 'D', 0, '003201', '0008', '2032-01-01 00:00:00', '1990-07-14 00:00:00'),
       (32, '00003202', 'Clen 3202', 'Skopje', '3202990455032', 'D', 0, '003202', '0008', '2032-06-15 00:00:00', '1985-02-03 00:00:00');
-- a-kusok_visok_popis (Konfig ostavi_ceni_popis_izv D): unit 32's count 3201 of 30.4.2032, 032001
-- counted 4 of 5 at 12 with 20 % tax (10 without); unit 32 received it on 32/20/3204 (3 at 6) and
-- 32/20/3205 (1 at 8): last purchase price 8, average 6.5.
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Sifra_dokK, Sifra_dokV, Broj_dok_k, Broj_dok_v)
VALUES (3201, 32, '2032-04-30', 'Popis 32', 'N', 'N', 'N', 991, 992, 0, 0);
INSERT INTO RPopis (IDPopis, Sifra_art, Popis, KnigSost, Cena, DanCena, POsn, Sifra_Tar) VALUES (3201, '032001', 4, 5, 12, 'D', 20, '002');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena)
VALUES (32, 20, 3204, 'V', '2', '003202', '2032-04-02', 'N'), (32, 20, 3205, 'V', '2', '003202', '2032-04-20', 'N');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, DanDokCena)
SELECT DokrID, 32, '20', Broj_dok, 1, Datum_dok, '032001', Sifra_Kup, 'V', CASE Broj_dok WHEN 3204 THEN 3 ELSE 1 END,
       CASE Broj_dok WHEN 3204 THEN 6 ELSE 8 END, CASE Broj_dok WHEN 3204 THEN 6 ELSE 8 END, CASE Broj_dok WHEN 3204 THEN 6 ELSE 8 END,
       CASE Broj_dok WHEN 3204 THEN 6 ELSE 8 END, 'N'
FROM Dokr WHERE Sifra_oe = 32 AND Sifra_dok = 20;
-- a-prodart_komint, a-man_TopCustRep, a-man_CallSheet: buyer 003201 is of division 1 number 32 and
-- 003202's own salesman is 32 (though 33 sold to it); 032002 is supplied by 003202 and kept at
-- location L32; invoice 32/10/3206 of 25.4.2032 sells 003201 one 032002 at 20.
INSERT INTO KDrugo1 (Sifra_1K, Ime_1K) VALUES (32, 'Klasa 32');
UPDATE Komint SET Kdrugo1 = 32 WHERE Sifra_Kup = '003201';
UPDATE Komint SET Sifra_Pat = '32' WHERE Sifra_Kup = '003202';
UPDATE KatArt SET Kto = '003202', lokacija = 'L32' WHERE Sifra_Art = '032002';
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Datum_dok, DanDokCena)
VALUES (32, 10, 3206, 'I', '1', '003201', '32', '2032-04-25', 'N');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, DanDokCena)
SELECT DokrID, 32, '10', 3206, 1, Datum_dok, '032002', '003201', 'I', 1, 20, 20, 5, 5, 'N' FROM Dokr WHERE Sifra_oe = 32 AND Sifra_dok = 10 AND Broj_dok = 3206;
-- a-preglvozila: vehicles 032011 (brand 32) and 032012 (no brand), both received by unit 32 on
-- 32/20/3207 of 3.5.2032 from 003202.
INSERT INTO DrgPodel (Sifra_Drg, Ime) VALUES (32, 'Brend 32');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Sifra_drg)
VALUES ('032011', 'Vozilo 3211', 'kom', '002', '000001', 'M', 'D', 'D', 1, 1000, 1000, 1000, 1000, 1000, 1000, 32),
       ('032012', 'Vozilo 3212', 'kom', '002', '000001', 'M', 'D', 'D', 1, 1000, 1000, 1000, 1000, 1000, 1000, NULL);
INSERT INTO Vozila (Sifra_Art, KomOznaka, BrSasija, BrMotor, GodProiz, GodModel, PotvrdaSoobr, Registracija, Sifra_Kup)
VALUES ('032011', 'V3211', 'SAS3211', 'MOT3211', '2032', '2032', '', '', '003202'), ('032012', 'V3212', 'SAS3212', 'MOT3212', '2032', '2032', '', '', '003202');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena) VALUES (32, 20, 3207, 'V', '2', '003202', '2032-05-03', 'N');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, DanDokCena)
SELECT d.DokrID, 32, '20', 3207, a.RBr, d.Datum_dok, a.Sifra_Art, '003202', 'V', 1, 1000, 1000, 1000, 1000, 'N'
FROM Dokr d, (SELECT 1 AS RBr, '032011' AS Sifra_Art UNION ALL SELECT 2, '032012') a WHERE d.Sifra_oe = 32 AND d.Sifra_dok = 20 AND d.Broj_dok = 3207;
-- a-prodart_komint with "Razbij" ticked: 032002 is made of two 032001 (its bill of material).
INSERT INTO Sostav (Sifra_Art, Sifra_Sur, Ima_Kolic, Cena, VkCena, VodeckiArtikal, KolicZbir, FiraProc, Za_Kolku, Sifra_Formula)
VALUES ('032002', '032001', 2, 10, 20, 'N', 'N', 0, 1, NULL);
