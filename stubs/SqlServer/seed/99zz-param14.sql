-- Seed of the stand-in SQL Server: unit 31's rows for the report options
-- tests (ParamOpc14Tests).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (31, 'Parametri 31', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GR31', 'Grupa 31', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR31', 31);
-- Salesman 31 and client 003101 with its shops (objects) 1 and 2, both on his route of 10.3.2031
-- (a-detalruti); that day he made invoice 31/10/3101 for shop 1 only: 1 x 1000 and 180 tax.
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (31, 'Patnik 31', 'D');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven)
VALUES ('003101', 'Kupuvac 3101', 'Ulica 31', 'Skopje', '', '4030000003101', 'D');
INSERT INTO KObj (Sifra_Kup, Sifra_Obj, ImeObj, SMesto, Aktiven) VALUES ('003101', 1, 'Prodavnica 31-1', 'Skopje', 'D'),
    ('003101', 2, 'Prodavnica 31-2', 'Skopje', 'D');
INSERT INTO RutiZaDatum (Sifra_Pat, Datum, Rbr, Sifra_Kup, Sifra_Obj) VALUES ('31', '2031-03-10', 1, '003101', 1),
    ('31', '2031-03-10', 2, '003101', 2);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Obj, Sifra_Pat, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (31, 10, 3101, 'I', '1', '003101', 1, '31', '2031-03-10', 'N', 1, 1180, 'Prodazba 31');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 31, '10', 3101, 1, '2031-03-10', '001001', '003101', 'I', 1, 1000, 1000, 0, 0, 18, '001', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 31 AND d.Sifra_dok = 10 AND d.Broj_dok = 3101;
-- a-sumpregl_podok: the same day's financial document of unit 31, an invoice to the client of type
-- 801 (1180 with 180 tax).
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Danok1, Opis)
VALUES (31, 801, 3101, 'F-3101', 10, 3101, '2031-03-10', '1200', '1', '003101', 1180, 0, '2031-03-10', 0, 180, 'Faktura 31');
-- Financial table 31 (a-pregl_per_fitab): the credit on account 7631 in the period. Journal 10/3101
-- of 10.3.2031 credits it 500 for unit 31; unit 1 has 300 on it, and 300 back (its balance stays 0).
INSERT INTO FiTabela VALUES (31, 'Tabela 31', '', NULL, NULL);
INSERT INTO FiStavki VALUES (31, 1, 'Prihodi 31', NULL, NULL, 'K', '+', NULL);
INSERT INTO FiKonta (FiID, RbrFi, Kto_Anal, Egzaktno_Kto, TekPocVk, D_P_SD_SP, Znak) VALUES (31, 1, '7631', 'D', 'T', 'P', '+');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, OdKade, Sts_Kniz, KolkuVrski, RbrNalog, Opis, Opis2, Sifra_Div) VALUES
    (10, 3101, '2031-03-10', '2031-03-10', 31, '7631', 0, 500, 'S', 'N', 0, 1, 'Prihod 31', '', NULL),
    (10, 3101, '2031-03-10', '2031-03-10', 1, '7631', 0, 300, 'S', 'N', 0, 2, 'Prihod 31 na 1', '', NULL),
    (10, 3101, '2031-03-10', '2031-03-10', 1, '7631', 300, 0, 'S', 'N', 0, 3, 'Storno 31 na 1', '', NULL);
-- a-profak with Konfig PodigPodrStaNar A: pro-forma 31/10/3101 holds wheat 031001 (Zito 31) on its
-- first line and barley 031002 (Arpa 31) on its second.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('031001', 'Zito 31', 'kg', '002', '000001', 'M', 'D', 'D', 1, 10, 10, 15, 15, 15, 15),
       ('031002', 'Arpa 31', 'kg', '002', '000001', 'M', 'D', 'D', 1, 10, 10, 12, 12, 12, 12);
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Uces, Rok) VALUES
    (31, 10, 3101, '003101', '2031-03-10 00:00:00', 'N', 0, 'N', 'N', 1, 0, 0);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, ImeMat, EdMera)
SELECT n.NarID, s.RBr, s.Art, s.Kolic, 15, 15, 5, '002', 0, k.ImeArt, k.EdMera
FROM Naracki n JOIN (SELECT 1 AS RBr, '031001' AS Art, 4 AS Kolic UNION ALL SELECT 2, '031002', 6) s
JOIN KatArt k ON k.Sifra_Art = s.Art
WHERE n.Sifra_oe = 31 AND n.Sifra_nar = 10 AND n.Broj_nar = 3101;
-- a-ispfakt with Konfig DajTezAmb D: invoice 31/10/3102 of 11.3.2031 holds 2 kg of wheat 031001 and
-- 4 crates 031009 (a packaging article of 2.5 kg a piece): 10 kg of packaging.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('031009', 'Gajba 31', 'kom', '002', '000001', 'M', 'D', 'D', 1, 50, 50, 50, 50, 50, 50);
INSERT INTO KatAmb (Sifra_Amb, ImeAmb, SodrziArt, VoGAmb, Povratna, DaliPlastika, Tezina_Amb) VALUES ('031009', 'Gajba 31', 0, 0, 'D', 'N', 2.5);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (31, 10, 3102, 'I', '1', '003101', '2031-03-11', 'N', 1, 231, 'Prodazba 31 so gajbi');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 31, '10', 3102, i.RBr, '2031-03-11', i.Art, '003101', 'I', i.Kolic, i.Cena, i.Cena, 0, 0, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS RBr, '031001' AS Art, 2 AS Kolic, 15 AS Cena UNION ALL SELECT 2, '031009', 4, 50) i
WHERE d.Sifra_oe = 31 AND d.Sifra_dok = 10 AND d.Broj_dok = 3102;
