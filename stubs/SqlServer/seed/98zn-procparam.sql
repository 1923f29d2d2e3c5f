-- The procedures that now honour what the screens send (ProcParamTests), unit 77:
-- group of units G77 (its one member 77, one price list for all: a-cengrorg1 takes it) and group
-- of sales reps G77 (rep 71).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (77, 'Proc 77', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna, Edinstvena) VALUES ('G77', 'Grupa 77', 'D', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('G77', 77);

-- Groups of sales reps (a-grpat, BazaGrPat: the group read through sp_PodigniMatic 'GRPAT', its reps
-- through sp_lkpSGrPat, looked up through lkp_GrPat), made here unless another part made them.
CREATE TABLE IF NOT EXISTS GrPat (Sif_GrPat NVARCHAR(6) PRIMARY KEY COLLATE NOCASE, Ime_GrPat NVARCHAR(50));
CREATE TABLE IF NOT EXISTS SGrPat (Sif_GrPat NVARCHAR(6) COLLATE NOCASE, Sifra_Pat INT);
CREATE VIEW IF NOT EXISTS lkp_GrPat AS SELECT Sif_GrPat AS Sifra, Ime_GrPat AS Ime, '' AS Ime2 FROM GrPat;
CREATE VIEW IF NOT EXISTS Matic_GrPat AS SELECT *, Sif_GrPat AS Kluc FROM GrPat;
INSERT INTO GrPat (Sif_GrPat, Ime_GrPat) VALUES ('G77', 'Patnici 77');
INSERT INTO SGrPat (Sif_GrPat, Sifra_Pat) VALUES ('G77', 71);

-- Articles: 770001 (2 brand units a piece) added on 5.3.2019; 770002, added on 10.1.2018, last
-- saved on 1.6.2019; 770003 made of half a piece of 770001. Stock levels of 770001 in unit 77.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Kto, kolkudrg, Nabavna, Cena, Datum_Art_Poc, Datum_Cena) VALUES
    ('770001', 'Artikl 77 A', 'kom', '002', '000001', 'M', 'D', NULL, 2, 40, 50, '2019-03-05 00:00:00', '2019-03-05 00:00:00'),
    ('770002', 'Artikl 77 B', 'kom', '002', '000002', 'M', 'D', NULL, 0, 20, 30, '2018-01-10 00:00:00', '2019-06-01 00:00:00'),
    ('770003', 'Proizvod 77', 'kom', '002', '000001', 'M', 'D', NULL, 0, 15, 20, '2018-01-10 00:00:00', '2018-01-10 00:00:00');
INSERT INTO Sostav (Sifra_Art, Sifra_Sur, Ima_Kolic, Cena, VkCena, VodeckiArtikal, KolicZbir, FiraProc, Za_Kolku)
VALUES ('770003', '770001', 0.5, 40, 20, 'N', 'N', 0, 1);
INSERT INTO OptZalPoOe (Sifra_Art, Sifra_OE, Dozvoleno, MinZal, MaxZal, OptZal) VALUES ('770001', 77, 'D', 1, 9, 5);

-- Clients: 770001 already sent to the other site (Prenesen marked), 770002 not, with two trading
-- objects, the second of them sent.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, Prenesen) VALUES
    ('770001', 'Prenesen 77', 'Ulica 77', 'Skopje', '', '', 'D', 'C'),
    ('770002', 'Nov 77', 'Ulica 78', 'Skopje', '', '', 'D', NULL);
INSERT INTO KObj (Sifra_Kup, Sifra_Obj, ImeObj, Adresa, SMesto, Aktiven, Prenesen) VALUES
    ('770002', 1, 'Prodavnica Centar 77', 'Ulica 77/1', 'Skopje', 'D', NULL),
    ('770002', 2, 'Prodavnica Aerodrom 77', 'Ulica 77/2', 'Skopje', 'D', 'C');

-- Unit 77's sales of June 2019 (type 110): 1 by rep 71 to 770001 (on card 77000001), 4 of 770001 at
-- 50, open for 200; 2 without a rep to 770002, 3 of 770002 at 30; 3 by rep 71 to 770001, 10 of
-- 770003 at 20. Invoices of 770001: 10/1 of 5.6.2019 on account 1200, open for 100; 10/2 of 7.6.2019
-- booked on the foreign buyers' account 1210, open for 150.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Sifra_Kor, Datum_dok, DanDokCena, Pec_Fisc, Toc200, Kto) VALUES
    (77, 110, 1, 'I', '1', '770001', 71, '77000001', '2019-06-10', 'N', 0, 200, NULL),
    (77, 110, 2, 'I', '1', '770002', NULL, NULL, '2019-06-12', 'N', 0, 0, NULL),
    (77, 110, 3, 'I', '1', '770001', 71, NULL, '2019-06-20', 'N', 0, 0, NULL),
    (77, 10, 1, 'I', '1', '770001', NULL, NULL, '2019-06-05', 'N', 0, 100, '1200'),
    (77, 10, 2, 'I', '1', '770001', NULL, NULL, '2019-06-07', 'N', 0, 150, '1210');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 77, 110, d.Broj_dok, 1, d.Datum_dok, i.Art, d.Sifra_Kup, 'I', i.Kolic, i.Cena, i.Cena, i.Cena, i.Nab, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS Br, '770001' AS Art, 4 AS Kolic, 50 AS Cena, 40 AS Nab
                  UNION ALL SELECT 2, '770002', 3, 30, 20 UNION ALL SELECT 3, '770003', 10, 20, 15) i ON i.Br = d.Broj_dok
WHERE d.Sifra_oe = 77 AND d.Sifra_dok = 110;
-- Warehouse 77's items: invoice 77/110/1 and unit 53's 53/110/1 (seed 98p), a unit outside G77.
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Sifra_KatStatus, Lokacija, WHMSys, Sifra_Oe_WHM)
SELECT DokrID, 1, Sifra_oe, 'I', CASE WHEN Sifra_oe = 77 THEN '770001' ELSE '002001' END, CASE WHEN Sifra_oe = 77 THEN 4 ELSE 2 END,
       0, 'L-77', '1', 'P-77', 'D', 77
FROM Dokr WHERE Sifra_dok = 110 AND Broj_dok = 1 AND Sifra_oe IN (77, 53);

-- Card holders of unit 77: 77000001 bought on invoice 77/110/1, 77000002 bought nothing.
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor) VALUES
    (77, '77000001', 'Ana Kupuva', 'Skopje', '', 'D', 0, '770001', '0008'),
    (77, '77000002', 'Boris Ne', 'Skopje', '', 'D', 0, '770001', '0008');

-- Work orders of unit 77 opened on 1.6.2019: 1 takes apart article 001001 (razlozuvanje), 2 is a
-- standard one.
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Opis, Sifra_Kup, Sifra_Art_Sur) VALUES
    (77, 1, '2019-06-01 00:00:00', 'Razlozuvanje 77', '770001', '001001'),
    (77, 2, '2019-06-01 00:00:00', 'Standarden 77', '770001', NULL);

-- Unit 77's monthly plan PLAN77 for June 2019: 10 of 770001.
INSERT INTO PlanAzSta (Sifra_OE, ImePlan, Godina, PlanGodMes, Rbr, Sifra_Art, Mesec, Kolic, Vred, Proc, Cena)
VALUES (77, 'PLAN77', 2019, 'M', 1, '770001', 6, 10, 500, 0, 50);

-- G77's prices: 770001 (group 001, which G77 may work with) and 770002 (group 002, which it may not),
-- both stored as allowed.
INSERT INTO DozvOrgArt (Sif_GrOrg, Sifra_Gr) VALUES ('G77', '001');
INSERT INTO CenGrOrg (Sifra_Art, Sif_GrOrg, Cena, Dozv, CenaR, Ispraten) VALUES ('770001', 'G77', 55, 'D', 0, ''), ('770002', 'G77', 33, 'D', 0, '');
