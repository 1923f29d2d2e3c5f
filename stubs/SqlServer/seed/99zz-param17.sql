-- Stand-in seed: the report options that take effect: unit 34 'Parametri 34'
-- and its documents of August and September 2029, which no other area's report sees. Salesmen 34
-- and 340. Buyers: 003401 (town G34, region R34, type T34, kind 834, level 34, division 1 34, its
-- present salesman 340), 003402 (town G341, region R341, salesman 340, not active) and 003403 (town
-- G341, region R341, salesman 34, may not be supplied: MozeIsporaka N). Articles 034001 'Artikl 34'
-- (article division 1 34) and 034002 'Artikl 341' (brand 34).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (34, 'Parametri 34', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (34, 'Patnik 34', 'D'), (340, 'Patnik 340', 'D');
INSERT INTO Grad (Sifra_Grad, ImeGrad) VALUES ('G34', 'Grad 34'), ('G341', 'Grad 341');
INSERT INTO GRegion (Sifra_Reg, ImeRegion) VALUES ('R34', 'Region 34'), ('R341', 'Region 341');
INSERT INTO Gtipkup (TipKup, ImeTipKup) VALUES ('T34', 'Tip 34');
INSERT INTO TipKomint (Sifra_Tip, ImeTip) VALUES ('834', 'Vid 34');
INSERT INTO Nivo (Sifra_Nivo, ImeNivo) VALUES ('34', 'Nivo 34');
INSERT INTO KDrugo1 (Sifra_1K, Ime_1K) VALUES (34, 'Podelba 34');
INSERT INTO Drugo1 (Sifra_1, Ime_1) VALUES (34, 'Art. podelba 34');
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (34, 'Divizija 34'), (341, 'Divizija 341');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, Sifra_Grad, Sifra_reg, TipKup, Sifra_Tip, Sifra_Nivo, Kdrugo1, Sifra_Pat, MozeIsporaka) VALUES
    ('003401', 'Kupuvac 3401', 'Ulica 34', 'Grad 34', '', '4030000003401', 'D', '1', 'G34', 'R34', 'T34', '834', '34', 34, 340, 'D'),
    ('003402', 'Kupuvac 3402', 'Ulica 341', 'Grad 341', '', '4030000003402', 'N', '1', 'G341', 'R341', NULL, NULL, NULL, NULL, 340, 'D'),
    ('003403', 'Kupuvac 3403', 'Ulica 342', 'Grad 341', '', '4030000003403', 'D', '1', 'G341', 'R341', NULL, NULL, NULL, NULL, 34, 'N');
INSERT INTO DrgPodel (Sifra_Drg, Ime) VALUES (34, 'Brend 34');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Drugo1, Sifra_drg) VALUES
    ('034001', 'Artikl 34', 'kom', '002', '000001', 'M', 'D', 'D', 1, 8, 8, 10, 12, 12, 10, 34, NULL),
    ('034002', 'Artikl 341', 'kom', '002', '000001', 'M', 'D', 'D', 1, 15, 15, 20, 24, 24, 20, NULL, 34);

-- Invoices (type 10, a-spis_fakt): 34/10/1 of 10.9.2029 to 003401 by salesman 34, 5 of 034001 at
-- 10; 34/10/2 of 20.9.2029 to 003402 by 340, 2 of 034002 at 20; and a transfer to unit 1 (type 341,
-- Sifra_Za 3) 34/341/1 of 25.9.2029, 3 of 034001 at 10.
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok)
VALUES (341, 'Prenos 34', 10, 'PRENOSNICA', 'D', 'N', '+', 'I', '1', '3', 'N', 'N', 'N', 'D', 12);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Prim, Sifra_Pat, Datum_dok, DanDokCena, Kurs, Toc200, Opis) VALUES
    (34, 10, 1, 'I', '1', '003401', NULL, '34', '2029-09-10', 'N', 1, 50, 'Prodazba 34-1'),
    (34, 10, 2, 'I', '1', '003402', NULL, '340', '2029-09-20', 'N', 1, 40, 'Prodazba 34-2'),
    (34, 341, 1, 'I', '3', NULL, 1, NULL, '2029-09-25', 'N', 1, 30, 'Prenos 34-1');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 34, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, i.Art, d.Sifra_Kup, 'I', i.Kolic, i.Cena, i.Cena, i.Cena, 8, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 10 AS Dok, 1 AS Br, '034001' AS Art, 5 AS Kolic, 10 AS Cena
                  UNION ALL SELECT 10, 2, '034002', 2, 20
                  UNION ALL SELECT 341, 1, '034001', 3, 10) i ON i.Dok = d.Sifra_dok AND i.Br = d.Broj_dok
WHERE d.Sifra_oe = 34 AND d.Datum_dok LIKE '2029-09-%';

-- The buyers' invoices in finance (a-stasani_fakt), in no journal: F-3401 of 10.9.2029 to 003401
-- (100, by salesman 34), F-3402 to 003402 (200, by 340) and F-3403 to 003403 (50, by 340).
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Sifra_Pat, Opis) VALUES
    (34, 801, 3401, 'F-3401', '1200', '1', '003401', 100, 0, '2029-09-10', 30, '34', 'Faktura 3401'),
    (34, 801, 3402, 'F-3402', '1200', '1', '003402', 200, 0, '2029-09-12', 30, '340', 'Faktura 3402'),
    (34, 801, 3403, 'F-3403', '1200', '1', '003403', 50, 0, '2029-09-14', 30, '340', 'Faktura 3403');

-- Open orders of unit 34 (a-zal_ponar): 34/341/1 of 1.8.2029 (order group 34), 4 of 034001, and
-- 34/342/1 of 2.8.2029 (order group 341), 6 of 034002.
INSERT INTO GrNar (Sifra_GrNar, ImeGrNar, VlIzlNar, SifNarZatv) VALUES (34, 'Grupa naracki 34', 'I', ''), (341, 'Grupa naracki 341', 'I', '');
INSERT INTO TipNarac (Sifra_Nar, ImeNar, Naslov, Plus_Minus, VlIzl, DaliVredn, DaliKolic, DaliDev, Dozv_Neg, Sifra_GrNar) VALUES
    (341, 'Naracka 34', 'NARACKA', '+', 'I', 'D', 'D', 'N', 'D', 34), (342, 'Naracka 341', 'NARACKA', '+', 'I', 'D', 'D', 'N', 'D', 341);
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs)
VALUES (34, 341, 1, '003401', '2029-08-01', '2029-08-10', 'N', 40, 'N', 'N', 1), (34, 342, 1, '003401', '2029-08-02', '2029-08-10', 'N', 120, 'N', 'N', 1);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 1, CASE Sifra_nar WHEN 341 THEN '034001' ELSE '034002' END, CASE Sifra_nar WHEN 341 THEN 4 ELSE 6 END,
       10, 10, 5, '002', 0, 'N', 'N', 'kom'
FROM Naracki WHERE Sifra_oe = 34 AND Broj_nar = 1 AND Sifra_nar IN (341, 342);

-- Consignment with buyer 003401 (a-sost_kons, type 148 'Vo konsignacija' of seed/95-isporaki.sql):
-- 34/148/1 of 5.8.2029 in division 34, 10 of 034001; 34/148/2 of 6.8.2029 in division 341, 4 of 034002.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Div, Datum_dok, DanDokCena, Kurs, Toc200, Opis) VALUES
    (34, 148, 1, 'I', '1', '003401', 34, '2029-08-05', 'N', 1, 100, 'Konsignacija 34-1'),
    (34, 148, 2, 'I', '1', '003401', 341, '2029-08-06', 'N', 1, 80, 'Konsignacija 34-2');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 34, 148, d.Broj_dok, 1, d.Datum_dok, CASE d.Broj_dok WHEN 1 THEN '034001' ELSE '034002' END, '003401', 'I',
       CASE d.Broj_dok WHEN 1 THEN 10 ELSE 4 END, 10, 10, 10, 8, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 34 AND d.Sifra_dok = 148;

-- Salesmen's group P34 (salesman 34) and unit group GR34 (unit 34): a-specifkup's "G. patnici"
-- and unit group.
INSERT INTO GrPat (Sif_GrPat, Ime_GrPat) VALUES ('P34', 'Patnici 34');
INSERT INTO SGrPat (Sif_GrPat, Sifra_Pat) VALUES ('P34', 34);
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GR34', 'Grupa 34', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR34', 34);

-- Buyer 003404 (a-klpokart in foreign currency): F-3404 of 5.10.2029, 100 EUR (6150 den., due in 10
-- days), of which 40 EUR (2460 den.) paid on 25.10.2029 (813/3404), and F-3405 of 6.10.2029 in
-- denars (500, due in 10 days), unpaid.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, Sifra_Grad, Sifra_Pat)
VALUES ('003404', 'Kupuvac 3404', 'Ulica 343', 'Grad 34', '', '4030000003404', 'D', '1', 'G34', 34);
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Dev_Dolzi, Dev_Pobaruva, Kurs, KojaVal, Datum_Dok, Rok, Sifra_Pat, Opis) VALUES
    (34, 801, 3404, 'F-3404', '1200', '1', '003404', 6150, 0, 100, 0, 61.5, '978', '2029-10-05', 10, '34', 'Faktura 3404'),
    (34, 801, 3405, 'F-3405', '1200', '1', '003404', 500, 0, 0, 0, 0, '', '2029-10-06', 10, '34', 'Faktura 3405'),
    (34, 813, 3404, 'U-3404', '1200', '1', '003404', 0, 2460, 0, 40, 61.5, '978', '2029-10-25', 0, '34', 'Uplata 3404');
INSERT INTO Zatv (AnId1, AnId2, Iznos, Iznos_Dev)
SELECT u.AnID, f.AnID, 2460, 40 FROM ANFINDOK u, ANFINDOK f WHERE u.BrojDok = 'U-3404' AND f.BrojDok = 'F-3404';
