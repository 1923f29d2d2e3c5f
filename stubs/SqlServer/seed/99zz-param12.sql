-- Seed of the stand-in SQL Server: unit 29's rows for the report options
-- tests (ParamOpc12Tests), all of July 2031.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (29, 'Parametri 29', 'G', 'M', 'N', 'N', 'Skopje');
-- Plant GR29 (unit 29 only). Articles: bread 029001 made by recipe R29 of flour 029002; 029003 goes
-- out in crates 029009, one crate for 12; meat 029004 in pieces and kg; 029005 sent on consignment;
-- 029006 counted (catalogue purchase price 25, wholesale 40).
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GR29', 'Pogon 29', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR29', 29);
INSERT INTO KatAmb (Sifra_Amb, ImeAmb, SodrziArt, VoGAmb, Povratna, DaliPlastika, Tezina_Amb) VALUES ('029009', 'Gajba 29', 12, 0, 'D', 'D', 1);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, DogCena, MalCena, Sifra_Amb) VALUES
    ('029001', 'Leb 29', 'kom', '002', '000001', 'M', 'D', 'D', 1, 0, 0, 0, NULL),
    ('029002', 'Brasno 29', 'kg', '002', '000001', 'M', 'D', 'D', 1, 0, 0, 0, NULL),
    ('029003', 'Sok 29', 'kom', '001', '000001', 'M', 'D', 'D', 1, 0, 0, 0, '029009'),
    ('029004', 'Meso 29', 'kg', '001', '000001', 'M', 'D', 'D', 1, 0, 0, 0, NULL),
    ('029005', 'Vino 29', 'sh', '001', '000001', 'M', 'D', 'D', 1, 0, 0, 0, NULL),
    ('029006', 'Kafe 29', 'kom', '001', '000001', 'M', 'D', 'D', 1, 25, 40, 50, NULL);
INSERT INTO SostavKontr VALUES ('029001', 'R29', '029002', 50, 'D', 100, '2031-07-01 00:00:00');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Aktiven) VALUES ('002901', 'Kupuvac 29', 'Ulica 29', 'Skopje', 'D');
-- Unit 29's documents: 20/2901 receipt of 40 breads (1.7), 20/2902 and 20/2903 coffee 10 at 30 and
-- 10 at 36 (1.7, 2.7), 20/2904 meat 2 pieces of 50 kg at 100 with 18 % tax (6.7); 10/2901 invoice to
-- 002901 (5.7): 4 crates alone and 24 juices in 2 crates, 100 in all; 941/2901 a transfer (Sifra_Za 3)
-- to 002901 of 40 (5.7); 148/2901 10 bottles of wine at 20 with 18 % tax into its consignment (7.7).
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200) VALUES
    (29001, 29, 20, 2901, 'V', '2', NULL, '2031-07-01', 'N', 1, 0),
    (29002, 29, 20, 2902, 'V', '2', NULL, '2031-07-01', 'N', 1, 300),
    (29003, 29, 20, 2903, 'V', '2', NULL, '2031-07-02', 'N', 1, 360),
    (29004, 29, 20, 2904, 'V', '2', NULL, '2031-07-06', 'N', 1, 5000),
    (29005, 29, 10, 2901, 'I', '1', '002901', '2031-07-05', 'N', 1, 100),
    (29006, 29, 941, 2901, 'I', '3', '002901', '2031-07-05', 'N', 1, 40),
    (29007, 29, 148, 2901, 'I', '1', '002901', '2031-07-07', 'N', 1, 200);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Alt_Kolic, Cena, DokCena, NabCena, PTar, POsn, BrAmbal) VALUES
    (29001, 29, '20', 2901, 1, '2031-07-01', '029001', NULL, 'V', 40, NULL, 0, 0, 0, '002', 5, NULL),
    (29002, 29, '20', 2902, 1, '2031-07-01', '029006', NULL, 'V', 10, NULL, 30, 30, 30, '001', 18, NULL),
    (29003, 29, '20', 2903, 1, '2031-07-02', '029006', NULL, 'V', 10, NULL, 36, 36, 36, '001', 18, NULL),
    (29004, 29, '20', 2904, 1, '2031-07-06', '029004', NULL, 'V', 50, 2, 100, 100, 100, '001', 18, NULL),
    (29005, 29, '10', 2901, 1, '2031-07-05', '029009', '002901', 'I', 4, NULL, 10, 10, 10, '001', 18, NULL),
    (29005, 29, '10', 2901, 2, '2031-07-05', '029003', '002901', 'I', 24, NULL, 2.5, 2.5, 2.5, '001', 18, 2),
    (29006, 29, '941', 2901, 1, '2031-07-05', '029003', '002901', 'I', 16, NULL, 2.5, 2.5, 2.5, '001', 18, NULL),
    (29007, 29, '148', 2901, 1, '2031-07-07', '029005', '002901', 'I', 10, NULL, 20, 20, 20, '001', 18, NULL);
-- Counts 2901 (30.7) and 2902 (31.7) of unit 29, partial: 18 coffees counted.
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Sifra_dokK, Sifra_dokV, Broj_dok_k, Broj_dok_v)
VALUES (2901, 29, '2031-07-30', 'Popis 29', 'N', 'N', 'D', 991, 992, 0, 0), (2902, 29, '2031-07-31', 'Popis 29 b', 'N', 'N', 'D', 991, 992, 0, 0);
INSERT INTO LPopis (IDPopis, Broj, Rbr, Sifra_art, Popis) VALUES (2901, 1, 1, '029006', 18), (2902, 1, 1, '029006', 18);
-- Partner 002902, buyer and supplier: invoice F-2901 to it on account 1200 (10.7) and its invoice
-- D-2902 on account 2200 (12.7).
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Aktiven) VALUES ('002902', 'Partner 29', 'Ulica 29', 'Skopje', 'D');
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Opis) VALUES
    (29, 801, 2901, 'F-2901', NULL, NULL, NULL, '1200', '1', '002902', 300, 0, '2031-07-10', 30, 'Faktura 2901'),
    (29, 802, 2902, 'D-2902', NULL, NULL, NULL, '2200', '2', '002902', 0, 120, '2031-07-12', 30, 'Faktura od 2902');
-- Receipts 20/2905 (liquidated) and 20/2906 of 8.7, not yet posted (a-azurdok).
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, DanDokCena, Kurs, Toc200, Likvid) VALUES
    (29008, 29, 20, 2905, 'V', '2', '2031-07-08', 'N', 1, 10, 'D'), (29009, 29, 20, 2906, 'V', '2', '2031-07-08', 'N', 1, 20, NULL);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (29008, 29, '20', 2905, 1, '2031-07-08', '029002', 'V', 1, 10, 10, 10, '002', 5),
    (29009, 29, '20', 2906, 1, '2031-07-08', '029002', 'V', 2, 10, 10, 10, '002', 5);
-- Coffee 029007 with its alternative name and a box of 6 (packing 1) for the GS1 label (a-etik-rok-lot).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nom, alt_ime)
VALUES ('029007', 'Kafe 29 mleano', 'kom', '001', '000001', 'M', 'D', 'D', 1, '5310000002907', 'Ground coffee 29');
INSERT INTO ABarPak (Sifra_Art, Nom, Sifra_KatPak, OpisPak, ZaKolic, NetoTez, BrutoTez) VALUES ('029007', '15310000002904', '1', 'Kutija 29', 6, 3, 3.2);
