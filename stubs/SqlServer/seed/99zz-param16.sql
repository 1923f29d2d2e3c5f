-- Stand-in seed: the report options that take effect: unit 33 'Parametri 33'
-- and its invoices of March 2033, which no other area's report sees. Articles 033001 (mark Drugo1 33),
-- 033002 (brand 33) and 033003 (location L33, made of one 033001 and one 033002); buyers 003301
-- (client mark KDrugo1 33) and 003302 (town G33).
-- Invoices (type 10): 33/10/1 of 5.3.2033 to 003301, booked in journal 33/1 of 10.3.2033: 2 of 033001
-- at 100 and 2 of 033003 at 50; 33/10/2 of 6.3.2033 to 003302, entered 2.4.2033 and booked in journal
-- 33/2 of 10.4.2033: 3 of 033002 at 10.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (33, 'Parametri 33', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Grad (Sifra_Grad, ImeGrad) VALUES ('G33', 'Grad 33');
INSERT INTO KDrugo1 (Sifra_1K, Ime_1K) VALUES (33, 'Klasa 33');
INSERT INTO Drugo1 (Sifra_1, Ime_1) VALUES (33, 'Oznaka 33');
INSERT INTO DrgPodel (Sifra_Drg, Ime) VALUES (33, 'Brend 33');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, Sifra_Grad, Kdrugo1) VALUES
    ('003301', 'Kupuvac 3301', 'Ulica 33', 'Skopje', '', '4030000003301', 'D', '1', NULL, 33),
    ('003302', 'Kupuvac 3302', 'Ulica 33', 'Grad 33', '', '4030000003302', 'D', '1', 'G33', NULL);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Drugo1, Sifra_drg, lokacija) VALUES
    ('033001', 'Artikal 3301', 'kom', '002', '000001', 'M', 'D', 'D', 1, 50, 50, 100, 100, 100, 100, 33, NULL, NULL),
    ('033002', 'Artikal 3302', 'kom', '002', '000001', 'M', 'D', 'D', 1, 5, 5, 10, 10, 10, 10, NULL, 33, NULL),
    ('033003', 'Artikal 3303', 'kom', '002', '000001', 'M', 'D', 'D', 1, 25, 25, 50, 50, 50, 50, NULL, NULL, 'L33');
INSERT INTO Sostav (Sifra_Art, Sifra_Sur, Ima_Kolic, Cena, VkCena, VodeckiArtikal, KolicZbir, FiraProc, Za_Kolku, Sifra_Formula) VALUES
    ('033003', '033001', 1, 50, 55, 'N', 'N', 0, 1, NULL), ('033003', '033002', 1, 5, 55, 'N', 'N', 0, 1, NULL);
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (33, 1, '2033-03-10'), (33, 2, '2033-04-10');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Datum_Vnes, Sifra_nal, Broj_nal, DanDokCena, Kurs, Toc200, Opis)
VALUES (33, 10, 1, 'I', '1', '003301', '2033-03-05', '2033-03-05', 33, 1, 'N', 1, 300, 'Prodazba 33-1'),
       (33, 10, 2, 'I', '1', '003302', '2033-03-06', '2033-04-02', 33, 2, 'N', 1, 30, 'Prodazba 33-2');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 33, '10', d.Broj_dok, i.RBr, d.Datum_dok, i.Art, d.Sifra_Kup, 'I', i.Kolic, i.Cena, i.Cena, i.Cena, i.Cena / 2, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS Br, 1 AS RBr, '033001' AS Art, 2 AS Kolic, 100 AS Cena
                  UNION ALL SELECT 1, 2, '033003', 2, 50
                  UNION ALL SELECT 2, 1, '033002', 3, 10) i ON i.Br = d.Broj_dok
WHERE d.Sifra_oe = 33 AND d.Sifra_dok = 10;
-- Unit group GR33 (unit 33 only), for a-promcenaproc's prices raised by unit group.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GR33', 'Grupa 33', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR33', 33);
-- Work order 33/1 (a-ceni_otst), closed 20.5.2033: receipt 33/60/1 of 10.5 took in 2 of product 033004
-- (mark Drugo1 33) at 60 and 2 of 033005 at 6; requisition 33/50/1 of 5.5 issued 4 of material 033006
-- at 25 (100, 25 a product).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Drugo1) VALUES
    ('033004', 'Proizvod 3304', 'kom', '002', '000001', 'M', 'D', 'D', 1, 60, 60, 60, 60, 60, 60, 33),
    ('033005', 'Proizvod 3305', 'kom', '002', '000001', 'M', 'D', 'D', 1, 6, 6, 6, 6, 6, 6, NULL),
    ('033006', 'Surovina 3306', 'kom', '002', '000001', 'M', 'D', 'D', 1, 25, 25, 25, 25, 25, 25, NULL);
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Zatv, Opis, Sifra_OePrim) VALUES (33, 1, '2033-05-02 00:00:00', '2033-05-20 00:00:00', 'Nalog 33', 33);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, DanDokCena, Kurs, Opis)
VALUES (33, 60, 1, 'V', '2', '2033-05-10', 'N', 1, 'Priem 33'), (33, 50, 1, 'I', '1', '2033-05-05', 'N', 1, 'Trebovanje 33');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 33, d.Sifra_dok, 1, i.RBr, d.Datum_dok, i.Art, d.VlIzl, i.Kolic, i.Cena, i.Cena, i.Cena, i.Cena, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 60 AS Dok, 1 AS RBr, '033004' AS Art, 2 AS Kolic, 60 AS Cena
                  UNION ALL SELECT 60, 2, '033005', 2, 6
                  UNION ALL SELECT 50, 1, '033006', 4, 25) i ON i.Dok = d.Sifra_dok
WHERE d.Sifra_oe = 33 AND d.Sifra_dok IN (50, 60);
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav)
SELECT d.DokrID, r.RabNalID, 33, d.Datum_dok, CASE d.Sifra_dok WHEN 60 THEN 'P' ELSE 'T' END
FROM Dokr d JOIN RabNal r ON r.Sifra_oeRab = 33 AND r.Broj_RabN = 1 WHERE d.Sifra_oe = 33 AND d.Sifra_dok IN (50, 60);
