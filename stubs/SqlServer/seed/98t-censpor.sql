-- Seed of the price tables and comparisons: unit 58, its articles 580001 and 580002 and
-- its supplier 580001, which no other seed uses.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (58, 'Magacin 58', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, TipKup) VALUES
    ('580001', 'Dobavuvac 58', 'Ulica 58', 'Skopje', '', '4030000000058', 'D', '1', '');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, broj_presmgrupa) VALUES
    ('580001', 'Caj 58 100g', 'kom', '002', '000001', 'M', 'D', 'D', 1, 0, 0, 0, 0, 0, 0, 1),
    ('580002', 'Med 58 1kg', 'kom', '002', '000001', 'M', 'D', 'D', 1, 0, 0, 0, 0, 0, 0, 1);
-- Unit 58 received 10 of 580001 and 5 of 580002 from supplier 580001 on 10.4.2023.
INSERT INTO Stavr (Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena) VALUES
    (58, 1, 1, 1, '2023-04-10', '580001', '580001', 'V', 10, 90, 90, 90, 90, 0, '002', 0, 'N'),
    (58, 1, 1, 2, '2023-04-10', '580002', '580001', 'V', 5, 40, 40, 40, 40, 0, '002', 0, 'N');

-- a-sporedba: unit 58's own prices (Lanvenex) against the fixed prices of its group of units 58
-- (CenGrOrg): 580001 sells at 100 against a fixed 120, 580002 at 50 as fixed.
INSERT INTO Lanvenex (Sifra_OE, Sifra_Art, Cena, DanCena) VALUES ('58', '580001', 100, 'D'), ('58', '580002', 50, 'D');
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('58', 'Grupa 58', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('58', 58);
INSERT INTO CenGrOrg (Sifra_Art, Sif_GrOrg, Cena, Dozv, CenaR, Ispraten) VALUES ('580001', '58', 120, 'D', 0, ''), ('580002', '58', 50, 'D', 0, '');

-- a-preg_komart: supplier 580001's own codes of both articles.
INSERT INTO SifKupArt (Sifra_Kup, Sifra_art, Sifra_Art_Kup, Prik_Fakt) VALUES ('580001', '580001', 'K58-1', 'D'), ('580001', '580002', 'K58-2', 'N');

-- Groups of clients (BazaGrKup: the group, its divisions, its clients; a-pr_gr_kup lists them
-- through sp_Pregled_GrKup, its check list through sp_Matic_Pregled's lkp_GrKup).
CREATE TABLE GrKup (Sif_GrKup NVARCHAR(6) PRIMARY KEY COLLATE NOCASE, ImeGrKup NVARCHAR(60), Aktivna NVARCHAR(1));
CREATE TABLE GrKupDiv (Sif_GrKup NVARCHAR(6) COLLATE NOCASE, Sifra_Div INT);
CREATE TABLE SGrKup (Sif_GrKup NVARCHAR(6) COLLATE NOCASE, Sifra_Kup NVARCHAR(10) COLLATE NOCASE);
CREATE VIEW lkp_GrKup AS SELECT Sif_GrKup AS Sifra, ImeGrKup AS Ime, '' AS Ime2 FROM GrKup;
INSERT INTO GrKup (Sif_GrKup, ImeGrKup, Aktivna) VALUES ('58', 'Dobavuvaci 58', 'D');
INSERT INTO SGrKup (Sif_GrKup, Sifra_Kup) VALUES ('58', '580001');

-- a-obrnabdog: article 580001's agreed purchase price 200 less 10 % (its list from 2023 on, from
-- supplier 580001) and the supplier's agreement of 5 % on its group 1. The ids are negative so
-- that the lists the tests add keep their ids from 1.
INSERT INTO SMCenArtNab (SMCenArtNabID, Sifra_Art, SMCenArtNab_Ime, CenaNab, Vazi_Od, Vazi_Do, TipRedAkc, Aktiven, Sifra_Kup, RabatProc1, RabatProc2, RabatProc3, RabatProc4, RabatProc5)
VALUES (-58, '580001', 'Dogovor 58', 200, '2023-01-01 00:00:00', '2099-12-31 00:00:00', 'R', 'D', '580001', 10, 0, 0, 0, 0);
INSERT INTO SMCenDob (SMCenDobID, Sifra_Kup, SMCenDob_Ime, Vazi_Od, Vazi_Do, Rok_Plak, TipRedAkc, Aktiven)
VALUES (-58, '580001', 'Dogovor 58', '2023-01-01 00:00:00', '2099-12-31 00:00:00', 30, 'R', 'D');
INSERT INTO SMCenDob_Sta (SMCenDobID, Sifra_Kup, Broj_PresmGrupa, Sifra_Plak, RabatProc1, RabatProc2, RabatProc3, RabatProc4, RabatProc5)
VALUES (-58, '580001', 1, 0, 5, 0, 0, 0, 0);
