-- Commercial reports: unit 87 'Komercijala 87' with documents of
-- September 2027, so no other area's report sees them. Salesmen 87 and 88 form group G87; client
-- 008701 is in client division 1 code 87, 008702 and 008703 in none.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (87, 'Komercijala 87', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (87, 'Patnik 87', 'D'), (88, 'Patnik 88', 'D');
INSERT INTO GrPat (Sif_GrPat, Ime_GrPat) VALUES ('G87', 'Patnici 87');
INSERT INTO SGrPat (Sif_GrPat, Sifra_Pat) VALUES ('G87', 87), ('G87', 88);
INSERT INTO KDrugo1 (Sifra_1K, Ime_1K) VALUES (87, 'Podelba 87');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, Kdrugo1, Sifra_Pat) VALUES
    ('008701', 'Kupuvac 8701', 'Ulica 87', 'Skopje', '', '4030000008701', 'D', '1', 87, 87),
    ('008702', 'Kupuvac 8702', 'Ulica 88', 'Skopje', '', '4030000008702', 'D', '1', NULL, 87),
    ('008703', 'Kupuvac 8703', 'Ulica 89', 'Bitola', '', '4030000008703', 'D', '1', NULL, 88),
    ('008704', 'Dobavuvac 8704', 'Ulica 90', 'Skopje', '', '4030000008704', 'D', '1', NULL, NULL),
    ('008705', 'Dobavuvac 8705', 'Ulica 91', 'Ohrid', '', '4030000008705', 'D', '1', NULL, NULL);
-- Articles of brand 87 (DrgPodel): coffee 008701 and tea 008702 (subgroup 000001, group 001), and the
-- juice 008703 without a brand (subgroup 000002, group 002).
-- Coffee and tea are also in article division 4 code 87 (Drugo4).
INSERT INTO DrgPodel (Sifra_Drg, Ime) VALUES (87, 'Brend 87');
INSERT INTO Drugo4 (Sifra_4, Ime_4) VALUES (87, 'Podelba4 87');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Sifra_drg, Drugo4) VALUES
    ('008701', 'Kafe 87', 'kg', '002', '000001', 'M', 'D', 'D', 1, 40, 40, 60, 70, 70, 60, 87, 87),
    ('008702', 'Caj 87', 'kom', '002', '000001', 'M', 'D', 'D', 1, 20, 20, 40, 45, 45, 40, 87, 87),
    ('008703', 'Sok 87', 'l', '001', '000002', 'M', 'D', 'D', 1, 10, 10, 20, 25, 25, 20, NULL, NULL);

-- Receipts (type 20) and invoices (type 10) of September 2027, prices without tax: 87/20/1 of 1.9
-- from 008704, 100 coffee at 40 and 50 tea at 20; 87/20/2 of 2.9 from 008705, 30 juice at 10;
-- 87/10/1 of 6.9 to 008701 by salesman 87, 10 coffee at 60 and 10 tea at 40 (1000); 87/10/2 of 7.9
-- to 008701 by 87, 5 coffee at 60 and 10 juice at 20 (500); 87/10/3 of 6.9 to 008703 by 88, 15
-- juice at 20 (300).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (87, 20, 1, 'V', '2', '008704', NULL, '2027-09-01', 'N', 1, 5000, 'Priem 87-1'),
       (87, 20, 2, 'V', '2', '008705', NULL, '2027-09-02', 'N', 1, 300, 'Priem 87-2'),
       (87, 10, 1, 'I', '1', '008701', '87', '2027-09-06', 'N', 1, 1000, 'Prodazba 87-1'),
       (87, 10, 2, 'I', '1', '008701', '87', '2027-09-07', 'N', 1, 500, 'Prodazba 87-2'),
       (87, 10, 3, 'I', '1', '008703', '88', '2027-09-06', 'N', 1, 300, 'Prodazba 87-3');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 87, CAST(d.Sifra_dok AS TEXT), d.Broj_dok, i.RBr, d.Datum_dok, i.Art, d.Sifra_Kup, d.VlIzl, i.Kolic, i.Cena, i.Cena, i.Cena, i.Nab, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 20 AS Dok, 1 AS Br, 1 AS RBr, '008701' AS Art, 100 AS Kolic, 40 AS Cena, 40 AS Nab
                  UNION ALL SELECT 20, 1, 2, '008702', 50, 20, 20
                  UNION ALL SELECT 20, 2, 1, '008703', 30, 10, 10
                  UNION ALL SELECT 10, 1, 1, '008701', 10, 60, 40
                  UNION ALL SELECT 10, 1, 2, '008702', 10, 40, 20
                  UNION ALL SELECT 10, 2, 1, '008701', 5, 60, 40
                  UNION ALL SELECT 10, 2, 2, '008703', 10, 20, 10
                  UNION ALL SELECT 10, 3, 1, '008703', 15, 20, 10) i ON i.Dok = d.Sifra_dok AND i.Br = d.Broj_dok
WHERE d.Sifra_oe = 87;

-- Routes for days (a-periodruti): salesman 87 on 6.9.2027 visits 008701 (invoice 87/10/1) and
-- 008702 (nothing), on 7.9 008701 (87/10/2); salesman 88 on 6.9 visits 008703 (87/10/3).
INSERT INTO RutiZaDatum (Sifra_Pat, Datum, Rbr, Sifra_Kup, Sifra_Obj) VALUES
    ('87', '2027-09-06', 1, '008701', NULL), ('87', '2027-09-06', 2, '008702', NULL),
    ('87', '2027-09-07', 1, '008701', NULL), ('88', '2027-09-06', 1, '008703', NULL);

-- Code tables' reviews (the Pregled button of their screens): unit of measure K87, characteristic 87,
-- group of divisions G87 with division 87, group of accounts 870 with account 8700, group of
-- operations 000087 with operation 000087, machine kind 87, packing category 87, process 87 with its
-- phase 87, the norm of operation 87 on machine kind 87 and salesman 87's plan of September 2027 for
-- subgroup 000001 (the plan of the cost centres, which other tests list whole, is made by the test).
INSERT INTO EdMeriList (EdMera, ImeEdMera, OpisEdMera) VALUES ('K87', 'Kutija 87', 'Kutija od 12');
INSERT INTO Karakterist (Sifra_Karakt, ImeKarakt, SkrOzn, MaxDec, DefVredn) VALUES (87, 'Karakt 87', 'K87', 2, 1);
INSERT INTO GrDiviz (Gr_Div, ImeGrDiv) VALUES ('G87', 'Grupa divizii 87');
INSERT OR IGNORE INTO Divizii (Sifra_Div, ImeDiv) VALUES (87, 'Divizija 87');
UPDATE Divizii SET Gr_Div = 'G87', ImeGrDiv = 'Grupa divizii 87' WHERE Sifra_Div = 87;
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('8700', 'Prihodi 87', '870');
INSERT INTO GrAnalPlan (Sif_GrAnalPlan, Ime_GrAnalPlan) VALUES ('870', 'Prihodi 87');
INSERT INTO GrAnalPlanSt VALUES ('870', '8700', 'P');
INSERT INTO OperacGr (Sif_OperGr, ImeOperGr) VALUES ('000087', 'Grupa operacii 87');
INSERT INTO Operac (Sif_Oper, ImeOper, Sif_OperGr) VALUES ('000087', 'Operacija 87', '000087');
INSERT INTO PodOperac (Sif_Oper, Sif_PodOper, ImePodOper) VALUES (87, 1, 'Podoperacija 87');
INSERT INTO MasinaVid VALUES (87, 'Masini 87', 'M87');
INSERT INTO NormPresmTros VALUES (87, 1, 87, 1, '1', 0, 870, 0);
INSERT INTO TipKatPakuv (Sifra_KatPak, ImeKatPak, Sifra_Pak) VALUES ('87', 'Paleta 87', 2);
INSERT INTO ProizProces (Sifra_PProces, Ime_PProces) VALUES (87, 'Proces 87');
INSERT INTO ProizFazi (Sifra_PFaza, Ime_PFaza) VALUES (87, 'Faza 87');
INSERT INTO ProizProcesFazi (Sifra_PProces, RbrFaza, Sifra_PFaza, DodOpisFaza) VALUES (87, 1, 87, 'Prva faza 87');
INSERT INTO PlanPatGrProiz VALUES ('87', 2027, 9, '');
INSERT INTO PlanPatGrProizSta VALUES ('87', 2027, 9, '', 1, '000001', 87, 8700, 1);
-- Group of clients G87 holds 008701 and 008702, group H87 none (a-komint's button of the groups of clients).
INSERT INTO GrKup (Sif_GrKup, ImeGrKup, Aktivna) VALUES ('G87', 'Kupuvaci 87', 'D'), ('H87', 'Novi kupuvaci 87', 'D');
INSERT INTO SGrKup (Sif_GrKup, Sifra_Kup) VALUES ('G87', '008701'), ('G87', '008702');
-- Register receipts of unit 87 (a-prod_povreme; type 100, register 1, each with its document
-- 87/100/n): 4.10.2027 at 08:10 2 coffee at 70, at 08:40 1 tea at 45, at 09:05 3 juice at 25.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (87, 100, 1, 'I', '1', NULL, '2027-10-04', 'D', 1, 140, 'Smetka 87-1'),
       (87, 100, 2, 'I', '1', NULL, '2027-10-04', 'D', 1, 45, 'Smetka 87-2'),
       (87, 100, 3, 'I', '1', NULL, '2027-10-04', 'D', 1, 75, 'Smetka 87-3');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 87, '100', d.Broj_dok, 1, d.Datum_dok, i.Art, 'I', i.Kolic, i.Cena, i.Cena, i.Cena, i.Cena, 5, '002', 0, 'D'
FROM Dokr d JOIN (SELECT 1 AS Br, '008701' AS Art, 2 AS Kolic, 70 AS Cena UNION ALL SELECT 2, '008702', 1, 45
                  UNION ALL SELECT 3, '008703', 3, 25) i ON i.Br = d.Broj_dok
WHERE d.Sifra_oe = 87 AND d.Sifra_dok = 100;
INSERT INTO KPromet (Sifra_oe, Grp_Kasa, BrKasa, Broj_Ska, Sifra_Oper, Rasknizen, Departm, Datum_Evid, DatumVreme, BrSmena, Otvoren)
VALUES (87, 100, 1, 1, 'operator', 'D', '1', '2027-10-04', '2027-10-04 08:10:00', 1, 'N'),
       (87, 100, 1, 2, 'operator', 'D', '2', '2027-10-04', '2027-10-04 08:40:00', 1, 'N'),
       (87, 100, 1, 3, 'operator', 'D', '3', '2027-10-04', '2027-10-04 09:05:00', 1, 'N');
-- Assortment list 87: coffee and tea of group 001 (a-katasortlista's review).
INSERT INTO KatAsortListi (Broj_ALista, Sifra1, Sifra2, Reden_broj) VALUES (87, '001', '008701', 1), (87, '001', '008702', 2);
-- Club card 87000001 of unit 87 (a-preglkor_jalvarex); the register receipt 87/100/1 was paid with it.
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor)
VALUES (87, '87000001', 'Klient 87', 'Skopje', '', 'D', 1000, NULL, NULL);
UPDATE Dokr SET Sifra_Kor = '87000001' WHERE Sifra_oe = 87 AND Sifra_dok = 100 AND Broj_dok = 1;
-- Approval 87/49/1 of 20.9.2027 to 008701 (a-prodart_komint's comparison of sales and approvals): 5 %
-- on the 15 coffee sold at 60 (45 + 5 % VAT).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, Imadodatna, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis)
VALUES (87, 49, 1, 'Z', 'I', 'K', '008701', '2027-09-20 00:00:00', 'Odobrenie 87');
INSERT INTO StaDokrOdobr VALUES
    ((SELECT DokrID FROM Dokr WHERE Sifra_oe = 87 AND Sifra_dok = 49 AND Broj_dok = 1), 87, 49, 1, 'Z', 'I', '2027-09-20 00:00:00',
     'O', 'KBO', 'N', 'D', 1, '008701', NULL, 15, 60, 5, 3, 45, 5, 47.25);
-- Client 008701's trading object 1 (a-kobjekt's page of the object).
INSERT INTO KObj (Sifra_Kup, Sifra_Obj, ImeObj, Adresa, SMesto, Telefon, Sifra_pat, KDrugo1, Aktiven, BrPoseti)
VALUES ('008701', 1, 'Market 87', 'Ulica 87a', 'Skopje', '02 870 870', 87, 87, 'D', 4);
-- Groups of articles G87 (holds the coffee 008701) and H87 (a-katart's button of the groups).
INSERT INTO GrArt (Sif_GrArt, ImeGrArt, Aktivna) VALUES ('G87', 'Artikli 87', 'D'), ('H87', 'Novi artikli 87', 'D');
INSERT INTO SGrArt (Sif_GrArt, Sifra_Art) VALUES ('G87', '008701');
-- Order 87/55/1 of 5.9.2027 by 008701 (a-naracka_scan printed by client and date): 10 coffee at 60 and
-- 5 tea at 40.
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs)
VALUES (87, 55, 1, '008701', '2027-09-05', '2027-09-06', 'N', 800, 'N', 'N', 1);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, i.RBr, i.Art, i.Kolic, i.Cena, i.Cena, 5, '002', 0, 'N', 'N', i.EdM
FROM Naracki JOIN (SELECT 1 AS RBr, '008701' AS Art, 10 AS Kolic, 60 AS Cena, 'kg' AS EdM UNION ALL SELECT 2, '008702', 5, 40, 'kom') i
WHERE Sifra_oe = 87 AND Sifra_nar = 55 AND Broj_nar = 1;
-- The juice 008703's bill of material (a-pr_sostav): 0.1 of coffee 008701 at a stored 35 for one litre.
INSERT INTO Sostav (Sifra_Art, Sifra_Sur, Ima_Kolic, Cena, Za_Kolku) VALUES ('008703', '008701', 0.1, 35, 1);
