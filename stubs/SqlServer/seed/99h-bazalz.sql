-- Unit 93 and its articles (bazalz): 930001 bread, planned by day and shift in a-planproizdn.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (93, 'Pekara 93', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('930001', 'Leb 93', 'kom', '002', '000001', 'M', 'D', 'D', 1, 20, 30, 30, 30, 30, 30);
-- Flour 930002, which unit 93's records of processing (a-zprerab) turn into bread 930001.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('930002', 'Brasno 93', 'kg', '002', '000001', 'M', 'D', 'D', 1, 25, 25, 25, 25, 25, 25);
-- Unit 93's stock: receipt 93/20/1 of 2.5.2027, 40 bread 930001. Its group of units G93 holds its
-- planned prices (CeniPlanski): 30 from 1.1.2027, 33 from 1.6.2027 (a-vnes_razlprod, Prevzemi).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200)
VALUES (93, 20, 1, 'V', '1', '000001', '2027-05-02', 'D', 1, 1200);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, POsn, PTar, DanDokCena)
SELECT DokrID, 93, '20', 1, 1, '2027-05-02', '930001', '000001', 'V', 40, 30, 30, 30, 5, '002', 'D'
FROM Dokr WHERE Sifra_oe = 93 AND Sifra_dok = 20 AND Broj_dok = 1;
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna, ZaedPlanCeni) VALUES ('G93', 'Pekari', 'D', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('G93', 93);
INSERT INTO CeniPlanski VALUES ('G93', '2027-01-01 00:00:00', '930001', 30, 'D'), ('G93', '2027-06-01 00:00:00', '930001', 33, 'D');
-- Receipt 93/20/2 of yesterday, 25 kg flour 930002 (a-zprerab's "Prevzemi" lists the unit's receipts
-- of the last five days, sp_PreglMatDokKratok), and the heads of that pick-list (frmMatic "Dokr").
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200)
VALUES (93, 20, 2, 'V', '1', '000001', date('now', '-1 day'), 'D', 1, 625);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, POsn, PTar, DanDokCena, EdMera)
SELECT DokrID, 93, '20', 2, 1, Datum_dok, '930002', '000001', 'V', 25, 25, 25, 25, 5, '002', 'D', 'kg'
FROM Dokr WHERE Sifra_oe = 93 AND Sifra_dok = 20 AND Broj_dok = 2;
INSERT OR IGNORE INTO SITE1SIF (KIME, CIME, sOpen, prefix, CIIME, KIIME, KOD) VALUES
    ('DOKR', 'Dokumenti', 'SELECT DokrID AS Sifra, ImeKup AS Komintent_______________, Sifra_dok AS Tip, Broj_dok AS Broj__, Datum_dok AS Datum_____ FROM Dokr LEFT JOIN Komint ON Komint.Sifra_Kup = Dokr.Sifra_Kup', '', 'ImeKup', 'DokrID,', 'a-matdok');
-- Orders 93/55/1 and 93/55/2 of unit 93 (F12 on an order's number lists them, sp_PreglNarKratokF12),
-- and the heads of that pick-list (frmMatic "DOKUMENTI": ID, client, type, number, date).
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Uces, Kasa, Rok) VALUES
    (93, 55, 1, '000001', '2027-05-03', '2027-05-05', 'N', 300, 'D', 'D', 1, 0, 0, 0),
    (93, 55, 2, '000001', '2027-05-04', '2027-05-06', 'N', 150, 'D', 'D', 1, 0, 0, 0);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 1, '930001', Broj_nar * 5, 30, 30, 5, '002', 0, 'D', 'D', 'kom' FROM Naracki WHERE Sifra_oe = 93 AND Sifra_nar = 55;
INSERT OR IGNORE INTO SITE1SIF (KIME, CIME, sOpen, prefix, CIIME, KIIME, KOD) VALUES
    ('DOKUMENTI', 'Dokumenti', 'SELECT NarID AS Sifra, ImeKup AS Komintent_______________, Sifra_nar AS Tip, Broj_nar AS Broj__, Datum_nar AS Datum_____ FROM Naracki LEFT JOIN Komint ON Komint.Sifra_Kup = Naracki.Sifra_Kup', '', 'ImeKup', 'NarID,', '');
-- Worker 9301 of unit 93 (the hours of a service work order under Konfig zemjod).
INSERT INTO Rabotnik (Sifra_Rab, ImeRab, Sifra_Oe) VALUES (9301, 'Marko Markovski', 93);
-- Service work order 93/1 of 6.5.2027 with its labour hours (Konfig zemjod): 3 hours of worker
-- 9301 at 500 on 10.5.2027.
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Zatv, Datum_Dog, Datum_Rok, Opis, Sifra_Kup, ImeKlient, Garancija, Sifra_Proiz, Pomosen)
VALUES (93, 1, '2027-05-06 00:00:00', NULL, '2027-05-06 00:00:00', '2027-05-20 00:00:00', 'Servis traktor', '000001', 'Petre', 'N', '930001', 'N');
INSERT INTO RabNalIzrab (RabNalID, Sifra_Rab, Datum, Operacija, RabCasovi, CenaCas)
SELECT RabNalID, 9301, '2027-05-10 00:00:00', 'Popravka', 3, 500 FROM RabNal WHERE Sifra_oeRab = 93 AND Broj_RabN = 1;
-- Receipt 93/20/3 of 1.7.2027 made for labels with serial codes (Sifra_Za 2: with Konfig
-- SerBrVoMagStavr a-pecetik_serbr opens the labels' dialog): 3 bread 930001 at 32, 2 kg flour 930002.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200)
VALUES (93, 20, 3, 'V', '2', '000001', '2027-07-01', 'D', 1, 146);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, POsn, PTar, DanDokCena)
SELECT DokrID, 93, '20', 3, 1, '2027-07-01', '930001', '000001', 'V', 3, 32, 32, 32, 5, '002', 'D' FROM Dokr WHERE Sifra_oe = 93 AND Sifra_dok = 20 AND Broj_dok = 3
UNION ALL
SELECT DokrID, 93, '20', 3, 2, '2027-07-01', '930002', '000001', 'V', 2, 25, 25, 25, 5, '002', 'D' FROM Dokr WHERE Sifra_oe = 93 AND Sifra_dok = 20 AND Broj_dok = 3;
-- Package 930003 (bread and flour) of unit 93's promotion AK93, running 2020-2099: a set is 2
-- bread 930001 at 5 % off and 1 kg flour 930002 (with Konfig akciiprodtab an issued document's
-- package row is expanded into them on save).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('930003', 'Paket 93', 'kom', '002', '000001', 'M', 'D', 'D', 1, 70, 80, 80, 80, 80, 80);
INSERT INTO AkciiPromo (Ozn_Akcija, Opis_Akcija, Aktivna, Datum_Poc, Datum_Kr) VALUES ('AK93', 'Paket leb i brasno', 'D', '2020-01-01', '2099-12-31');
INSERT INTO AkciiPromoSta (Ozn_Akcija, Sifra_Art_Osnoven, Sifra_Art_Paket, Kolicina, Cena, Rabat) VALUES
    ('AK93', '930001', '930003', 2, 30, 5), ('AK93', '930002', '930003', 1, 25, 0);
-- Unit 93's input scan list 1 of 2.7.2027 (a-magstavr with Konfig whm, "Od scan lista"): 3 kg flour
-- 930002 of lot L-9301 on P-01 scanned twice and 2 bread 930001 on P-02; not taken into a document.
-- The heads of the lists' pick-list (frmMatic "SCANLISTA": number, unit, date, document).
INSERT INTO ScanLista (Sifra_Oe, Tip_Lista, Broj_Lista, Datum_Lista, DokrID) VALUES (93, 2, 1, '2027-07-02', NULL);
INSERT INTO ScanListaSta (Sifra_Oe, Tip_Lista, Broj_Lista, Rbr, Sifra_Art, Kolic, LotBr, Lokacija) VALUES
    (93, 2, 1, 1, '930002', 2, 'L-9301', 'P-01'), (93, 2, 1, 2, '930001', 2, 'L-9302', 'P-02'), (93, 2, 1, 3, '930002', 1, 'L-9301', 'P-01');
INSERT OR IGNORE INTO SITE1SIF (KIME, CIME, sOpen, prefix, CIIME, KIIME, KOD) VALUES
    ('SCANLISTA', 'Skener listi', 'SELECT Broj_Lista AS Sifra, Sifra_Oe AS Edinica, Datum_Lista AS Datum_____, DokrID AS Dokument FROM ScanLista', '', 'Sifra_Oe', 'Broj_Lista,', '');
-- Order type 93, which goes into invoices (type 10), and unit 93's order 93/93/1 of two days ago:
-- 6 bread 930001 (a-magstavr takes it over into a new invoice with "..."). The heads of the orders'
-- pick-list (frmMatic "NARACKI": ID, client, type, number, date).
INSERT INTO TipNarac (Sifra_Nar, ImeNar, Naslov, Plus_Minus, VlIzl, DaliVredn, DaliKolic, DaliDev, Dozv_Neg, OdiVo_Sifra_Dok)
VALUES (93, 'Naracka za faktura 93', 'NARACKA', '+', 'I', 'D', 'D', 'N', 'D', 10);
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Uces, Kasa, Rok)
VALUES (93, 93, 1, '000001', date('now', '-2 day'), date('now'), 'N', 180, 'D', 'D', 1, 0, 0, 0);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 1, '930001', 6, 30, 30, 5, '002', 0, 'D', 'D', 'kom' FROM Naracki WHERE Sifra_oe = 93 AND Sifra_nar = 93 AND Broj_nar = 1;
INSERT OR IGNORE INTO SITE1SIF (KIME, CIME, sOpen, prefix, CIIME, KIIME, KOD) VALUES
    ('NARACKI', 'Naracki', 'SELECT NarID AS Sifra, ImeKup AS Komintent_______________, Sifra_nar AS Tip, Broj_nar AS Broj__, Datum_nar AS Datum_____ FROM Naracki LEFT JOIN Komint ON Komint.Sifra_Kup = Naracki.Sifra_Kup', '', 'ImeKup', 'NarID,', '');
