-- Report options (ParamOpc18Tests), unit 35 'Kartica 35' (unit group GR35): article
-- 035001 'Kartica 35' (tariff 18 %, planned price 118 with tax from 1.1.2032 for GR35) and its
-- documents of 2032, booked in journals 35/1 of 15.3.2032 and 35/2 of 15.4.2032 (a-kartart's journal
-- dates): receipt 35/20/1 of 1.3, 10 at 50, control number 35A (journal 35/1); invoice 35/10/1 of 10.3 to 003501 object 1,
-- 2 at 80 (35/1); invoice 35/10/2 of 5.4 to 003501 object 2, 3 at 80 (35/2); transfer 35/35/1 of
-- 10.4, 1 at 50 (Sifra_Za 3; 35/2). The invoices are salesman 35's; invoice 35/10/3 of
-- 20.3 (no journal) sells client 003502 4 of 035002 'Tezina 35' (brand 35, hierarchy H35, 0.5 kg a
-- piece, tariff 5 %; 035001 weighs 2 kg) at 30. Client 003501 is of client class 1 number 35
-- (a-stt_pokomerc).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (35, 'Kartica 35', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GR35', 'Grupa 35', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR35', 35);
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (35, 'Patnik 35', 'D');
INSERT INTO KDrugo1 (Sifra_1K, Ime_1K) VALUES (35, 'Klasa 35');
INSERT INTO DrgPodel (Sifra_Drg, Ime) VALUES (35, 'Brend 35');
INSERT INTO KatHier (Sifra_KHier, Ime_KHier) VALUES ('H35', 'Hierarhija 35');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, ImaObj, Kdrugo1) VALUES
    ('003501', 'Kupuvac 3501', 'Ulica 35', 'Grad 35', '', '4030000003501', 'D', '1', 'D', 35),
    ('003502', 'Kupuvac 3502', 'Ulica 35', 'Grad 35', '', '4030000003502', 'D', '1', 'N', NULL);
INSERT INTO KObj (Sifra_Kup, Sifra_Obj, ImeObj, Adresa, SMesto, Aktiven) VALUES
    ('003501', 1, 'Objekt 35-1', 'Ulica 35', 'Grad 35', 'D'), ('003501', 2, 'Objekt 35-2', 'Ulica 35', 'Grad 35', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Cena, tezina, sifra_drg, Sifra_KHier) VALUES
    ('035001', 'Kartica 35', 'kom', '001', 'M', 'D', 'D', 1, 50, 80, 2, NULL, NULL),
    ('035002', 'Tezina 35', 'kom', '002', 'M', 'D', 'D', 1, 20, 30, 0.5, 35, 'H35');
INSERT INTO CeniPlanski (Sif_GrOrg, Vazi_Od, Sifra_Art, Cena, DanCena) VALUES ('GR35', '2032-01-01', '035001', 118, 'D');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (35, 1, '2032-03-15'), (35, 2, '2032-04-15');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Sifra_Obj, Sifra_Pat, Datum_dok, DanDokCena, Kurs, Opis)
VALUES (35, 20, 1, 'V', '2', 35, 1, NULL, NULL, NULL, '2032-03-01', 'N', 1, 'Priem 35'),
       (35, 10, 1, 'I', '1', 35, 1, '003501', 1, '35', '2032-03-10', 'N', 1, 'Prodazba 35-1'),
       (35, 10, 2, 'I', '1', 35, 2, '003501', 2, '35', '2032-04-05', 'N', 1, 'Prodazba 35-2'),
       (35, 35, 1, 'I', '3', 35, 2, NULL, NULL, NULL, '2032-04-10', 'N', 1, 'Prenos 35');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena, KontrSer)
SELECT d.DokrID, 35, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, '035001', d.Sifra_Kup, d.VlIzl,
       CASE d.Sifra_dok WHEN 20 THEN 10 WHEN 35 THEN 1 ELSE d.Broj_dok + 1 END, CASE WHEN d.Sifra_dok = 10 THEN 80 ELSE 50 END,
       CASE WHEN d.Sifra_dok = 10 THEN 80 ELSE 50 END, CASE WHEN d.Sifra_dok = 10 THEN 80 ELSE 50 END, 50, 18, '001', 0, 'N',
       CASE WHEN d.Sifra_dok = 20 THEN 'KK>35A' END
FROM Dokr d WHERE d.Sifra_oe = 35 ORDER BY d.DokrID;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Datum_dok, DanDokCena, Kurs, Opis)
VALUES (35, 10, 3, 'I', '1', '003502', '35', '2032-03-20', 'N', 1, 'Prodazba 35-3');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 35, '10', 3, 1, d.Datum_dok, '035002', '003502', 'I', 4, 30, 30, 30, 20, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 35 AND d.Sifra_dok = 10 AND d.Broj_dok = 3;
-- Levels of 035001 in unit 35 (a-mmo-1): minimum 5, maximum 20, optimal 10.
INSERT INTO OptZalPoOe (Sifra_Art, Sifra_OE, Dozvoleno, MinZal, MaxZal, OptZal, MustStock) VALUES ('035001', 35, 'D', 5, 20, 10, 0);
