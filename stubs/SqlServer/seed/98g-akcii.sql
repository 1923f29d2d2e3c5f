-- Stand-in for SQL Server: seed of promotion sales and their reviews (MeniDod49:
-- a-zbpoart_akcii, a-preglprod_akcii, a-detpregl_akcii, a-kontr_akcii, a-presmakcrabat, a-preg_kol_rab,
-- a-katasortlista). Unit 43 (Akcii) sells its own articles coffee 004301 and biscuits 004302 in the
-- package 004309 of promotion AK43 (2 coffee at 50 and 1 biscuits at 58, 5 % off) in July 2027; a sale
-- line carries its package (Stavr.Sifra_Art_Paket) and how many packages it sold (Kolku_Akcii).

INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (43, 'Akcii', 'M', 'M', 'N', 'N', 'Skopje');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('004301', 'Kafe 200g', 'kom', '002', '000001', 'M', 'D', 'D', 1, 40, 40, 55, 55, 55, 55),
    ('004302', 'Keks 300g', 'kom', '002', '000001', 'M', 'D', 'D', 1, 45, 45, 62, 62, 62, 62),
    ('004309', 'Paket kafe i keks', 'kom', '002', '000001', 'M', 'D', 'N', 1, 0, 0, 158, 158, 158, 158);
INSERT INTO AkciiPromo (Ozn_Akcija, Opis_Akcija, Aktivna, Datum_Poc, Datum_Kr) VALUES ('AK43', 'Letna akcija', 'D', '2027-07-01', '2027-08-31');
INSERT INTO AkciiPromoSta (Ozn_Akcija, Sifra_Art_Osnoven, Sifra_Art_Paket, Kolicina, Cena, Rabat) VALUES
    ('AK43', '004301', '004309', 2, 50, 5),
    ('AK43', '004302', '004309', 1, 58, 5);
-- Invoices 43/10/1 (3 packages and 2 coffee outside the promotion) and 43/10/2 (2 packages, but only
-- 3 coffee where 4 belong: a-kontr_akcii shows it) by salesman 71 in July; 43/10/3 of 5.8.2027 without
-- its discount yet (a-presmakcrabat puts the promotion's 5 % on it).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (43, 10, 1, 'I', '1', '000001', '71', '2027-07-10', 'N', 1, 560.3, 'Akciska prodazba 1'),
       (43, 10, 2, 'I', '1', '000001', '71', '2027-07-12', 'N', 1, 252.7, 'Akciska prodazba 2'),
       (43, 10, 3, 'I', '1', '000001', '71', '2027-08-05', 'N', 1, 158, 'Akciska prodazba 3');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena, Sifra_Art_Paket, Kolku_Akcii)
SELECT d.DokrID, 43, '10', d.Broj_dok, s.RBr, d.Datum_dok, s.Art, '000001', 'I', s.Kolic, s.Cena, s.Cena, s.Cena, 40, 5, '002', s.Uces, 'N', s.Paket, s.Paketi
FROM Dokr d JOIN (SELECT 1 AS Br, 1 AS RBr, '004301' AS Art, 6 AS Kolic, 50 AS Cena, 5 AS Uces, '004309' AS Paket, 3 AS Paketi
    UNION ALL SELECT 1, 2, '004302', 3, 58, 5, '004309', 3
    UNION ALL SELECT 1, 3, '004301', 2, 55, 0, NULL, NULL
    UNION ALL SELECT 2, 1, '004301', 3, 50, 5, '004309', 2
    UNION ALL SELECT 2, 2, '004302', 2, 58, 5, '004309', 2
    UNION ALL SELECT 3, 1, '004301', 2, 50, 0, '004309', 1
    UNION ALL SELECT 3, 2, '004302', 1, 58, 0, '004309', 1) s ON s.Br = d.Broj_dok
WHERE d.Sifra_oe = 43 AND d.Sifra_dok = 10;

-- Routes for a day (a-rutizadatum, MaskRutiZaDatum / BazaRutiZaDatum: sp_PodigniRutiZaDatum,
-- sp_ZacuvajRutiZaDatum, sp_BrisiRutiZaDatum): a salesman's clients in visiting order on a date; the
-- reviews a-preglruti, a-detalruti and a-periodruti count a client visited when the salesman made a
-- document for it that day. Salesman 71's route of 10.7.2027: 000001 (invoice 43/10/1) and 000002.
CREATE TABLE RutiZaDatum (Sifra_Pat NVARCHAR(10), Datum DATE, Rbr INT, Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Obj INT);
INSERT INTO RutiZaDatum (Sifra_Pat, Datum, Rbr, Sifra_Kup, Sifra_Obj) VALUES ('71', '2027-07-10', 1, '000001', NULL), ('71', '2027-07-10', 2, '000002', NULL);

-- Vehicles (MeniDod72: a-analvoz, a-kart-voz, a-prod-vozila, a-preglvozila): the van 004340, an article
-- with its vehicle data (Vozila of seed 93-servis.sql, chassis ZCFC43000), received by unit 43 from
-- supplier 000002 on 8.7.2027 (43/20/1) and sold to 000001 on 20.7.2027 (43/10/4); a line carries the
-- chassis number in KontrSer.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('004340', 'Kombi Iveco Daily', 'kom', '002', '000001', 'M', 'D', 'D', 1, 1500000, 1500000, 1800000, 1800000, 1800000, 1800000);
INSERT INTO Vozila (Sifra_Art, KomOznaka, BrSasija, BrMotor, GodProiz, GodModel, PotvrdaSoobr, Registracija, Sifra_Kup)
VALUES ('004340', 'Daily 35S', 'ZCFC43000', 'F1C43', '2027', '2027', 'PS-43', '', '000002');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (43, 20, 1, 'V', '2', '000002', '2027-07-08', 'N', 1, 1500000, 'Priem vozilo'),
       (43, 10, 4, 'I', '1', '000001', '2027-07-20', 'N', 1, 1800000, 'Prodazba vozilo');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena, KontrSer)
SELECT DokrID, 43, CAST(Sifra_dok AS TEXT), Broj_dok, 1, Datum_dok, '004340', Sifra_Kup, VlIzl, 1, Toc200, Toc200, 1500000, 1500000, 18, '002', 0, 'N', 'ZCFC43000'
FROM Dokr WHERE Sifra_oe = 43 AND ((Sifra_dok = 20 AND Broj_dok = 1) OR (Sifra_dok = 10 AND Broj_dok = 4));

-- Project 004300 (a-proekt's table, seed 93-servis.sql) for client 000001: the van's receipt and sale above
-- belong to it (Dokr.Broj_Proekt), and so does order 43/55/1 of 1.7.2027 that agreed 2 vans at 1800000
-- (a-real-proekt shows its realization, a-pregl-dog-realiz and a-spec-dog-realiz agreed against realized).
INSERT INTO Proekt (Broj_Proekt, ImeProekt, Sifra_Kup, Datum_Otv) VALUES ('004300', 'Nabavka kombi', '000001', '2027-07-01');
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Toc200, DanDokCena, DanMagCena, Kurs, Broj_Proekt)
VALUES (43, 55, 1, '000001', '2027-07-01', 3600000, 'N', 'N', 1, '004300');
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 1, '004340', 2, 1800000, 1800000, 18, '002', 0, 'N', 'N', 'kom' FROM Naracki WHERE Sifra_oe = 43 AND Sifra_nar = 55 AND Broj_nar = 1;
UPDATE Dokr SET Broj_Proekt = '004300' WHERE Sifra_oe = 43 AND ((Sifra_dok = 20 AND Broj_dok = 1) OR (Sifra_dok = 10 AND Broj_dok = 4));

-- Working calendar (a-rabkalendar, MaskRabKalendar / BazaRabKalendar): a day and its mark (Sto, one
-- letter), listed by sp_list_rabkalendar.
CREATE TABLE RabKalendar (Datum DATE PRIMARY KEY, Sto NVARCHAR(1));

-- Quantity discounts on invoices (Usl_KolRab_Fra, BazaUslKolRabFra: from / to quantity, discount, for a
-- client type or division or for all), reviewed by a-preg_kol_rab through sp_Matic_Pregled over the
-- lookup view (the range as code, the discount as name): 10-49 pieces 2 %, from 50 pieces 5 %.
CREATE TABLE Usl_KolRab_Fra (Od_Kolic DECIMAL, Do_Kolic DECIMAL, Rabat DECIMAL, Sifra_Tip NVARCHAR(10), Sifra_Podelba NVARCHAR(10), Tip_Podelba NVARCHAR(2));
CREATE VIEW lkp_Usl_KolRab_Fra AS SELECT CAST(Od_Kolic AS TEXT) || '-' || CAST(Do_Kolic AS TEXT) AS Sifra, CAST(Rabat AS TEXT) || ' %' AS Ime, '' AS Ime2 FROM Usl_KolRab_Fra;
INSERT INTO Usl_KolRab_Fra (Od_Kolic, Do_Kolic, Rabat) VALUES (10, 49, 2), (50, 99999, 5);

-- Packaging stocktaking (a-popis_amb, ObrPopisAmbalaza): what a buyer holds is written off on a
-- document of type 146 (Konfig PopisAmb_SifDokKupuv; type 146 and crate 009501 of seed
-- 95-isporaki.sql). Unit 43 gave buyer 000001 10 crates on 5.7.2027 (43/146/1).
UPDATE Konfig SET PopisAmb_SifDokKupuv = '146';
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (43, 146, 1, 'I', '1', '000001', '2027-07-05', 'D', 1, 1000, 'Ambalaza izdadena');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT DokrID, 43, '146', 1, 1, Datum_dok, '009501', '000001', 'I', 10, 100, 100, 100, 100, 5, '002', 0, 'D'
FROM Dokr WHERE Sifra_oe = 43 AND Sifra_dok = 146 AND Broj_dok = 1;
