-- Stand-in for SQL Server: seed of the master data every area builds on (the schema is in
-- wtrg.sql): org unit 1, the document, journal and order types the jobs use, tariffs, groups and
-- subgroups with articles, units, the print settings row, one client, and the lookup-list
-- definitions (SITE1SIF) of these tables. Other areas add their rows in their own seed files.

-- Org unit 1, a wholesale warehouse (GolMal 'G') keeping goods and finance (SMatFin 'M').
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (1, 'Centrala', 'G', 'M', 'N', 'N', 'Skopje');

-- Document types. Vl_Izl: V in, I out; Plus_Minus: + the normal direction, - its reversal;
-- Sifra_Za: 1 for a buyer, 2 for a supplier; DaliFisc 'D' goes through the fiscal printer.
-- Zaokr_Suma_Dok: 10 + the decimals a document's total is rounded to; below 10 the total takes
-- Konfig's zaokr_fra (BazaTipDok.ZaokrSumaDok; seed/50-prodazba.sql sets 2 for the register).
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok) VALUES
    (10, 'Faktura', 10, 'FAKTURA', 'D', 'N', '+', 'I', '1', '1', 'D', 'N', 'N', 'D', 12),
    (20, 'Priemnica', 10, 'PRIEMNICA', 'D', 'N', '+', 'V', '1', '2', 'D', 'N', 'N', 'D', 12),
    (100, 'Smetka maloprodazba', 10, 'SMETKA', 'D', 'N', '+', 'I', '1', '1', 'N', 'N', 'D', 'D', 12),
    (801, 'Faktura kon kupuvac', 10, 'FAKTURA', 'N', 'N', '+', 'I', '1', '1', 'D', 'N', 'N', 'D', 2),
    (802, 'Faktura od dobavuvac', 10, 'FAKTURA', 'N', 'N', '+', 'V', '1', '2', 'D', 'N', 'N', 'D', 2),
    (991, 'Kusok po popis', 10, 'KUSOK', 'D', 'N', '+', 'I', '1', '1', 'N', 'N', 'N', 'D', 2),
    (992, 'Visok po popis', 10, 'VISOK', 'D', 'N', '+', 'V', '1', '2', 'N', 'N', 'N', 'D', 2);

-- Journal type 10 and the order types: a pro-forma invoice and a buyer's order.
INSERT INTO TipNal (Sifra_Nal, ImeNal, Knizi, SvojNal) VALUES (10, 'Nalog za knizenje', 'D', 'N');
INSERT INTO TipNarac (Sifra_Nar, ImeNar, Naslov, Plus_Minus, VlIzl, DaliVredn, DaliKolic, DaliDev, Dozv_Neg) VALUES
    (10, 'Profaktura', 'PROFAKTURA', '+', 'I', 'D', 'D', 'N', 'D'),
    (55, 'Naracka od kupuvac', 'NARACKA', '+', 'I', 'D', 'D', 'N', 'D');

-- Tariffs (VAT A 18%, B 5%), units, a brand, groups and subgroups.
INSERT INTO Tarifi VALUES ('001', 'DDV 18% (A)', 18), ('002', 'DDV 5% (B)', 5);
INSERT INTO DDVStapki VALUES ('2000-01-01 00:00:00', 18, 5);
INSERT INTO EdMeriList VALUES ('kg', 'kilogram', ''), ('kom', 'parce', ''), ('l', 'litar', '');
INSERT INTO Drugo2 (Sifra_2, Ime_2) VALUES (1, 'Domasno');
INSERT INTO Grupi (Sifra_Gr, Ime_Gr) VALUES ('001', 'Prehrana'), ('002', 'Pijaloci');
INSERT INTO Podgrupi (Sifra_Podg, Ime_Podg, Sifra_Gr) VALUES
    ('000001', 'Brasno i secer', '001'), ('000002', 'Sokovi', '002');

-- Articles: goods (SMatUsl 'M'), active, kept in stock, with their prices.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Nom) VALUES
    ('001001', 'Brasno T-400 1kg', 'kg', '002', '000001', 'M', 'D', 'D', 1, 38.5, 38.5, 55, 65, 65, 55, '5310000000012'),
    ('001002', 'Secer kristal 1kg', 'kg', '002', '000001', 'M', 'D', 'D', 1, 45, 45, 60, 70, 70, 60, '5310000000029'),
    ('002001', 'Sok portokal 1l', 'l', '001', '000002', 'M', 'D', 'D', 1, 50, 50, 75, 90, 90, 75, '5310000000036');

-- The buyer every area's documents use.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena) VALUES
    ('000001', 'Kupuvac', 'Ulica 1', 'Skopje', '', '4030000000001', 'D', '1');

-- Print settings of the forms (LogoID 0): no picture, two decimals.
INSERT INTO Logo (LogoID, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, DopTekst, PrikTezina)
VALUES (0, 'N', 'D', 'N', 'N', 2, 2, 'N', 'N', 'N', '', '', 'N', 'N', 'N', 'N', '', 'N');

-- Lookup lists (frmMatic) of these tables. A typed number filters the codes from it on (KIIME >= n),
-- so the codes kept as text with leading zeros are compared as numbers, as SQL Server compares them.
INSERT INTO SITE1SIF (KIME, CIME, sOpen, prefix, CIIME, KIIME, KOD) VALUES
    ('KATART', 'Artikli', 'SELECT TOP 1000 K.SIFRA_ART AS Sifra, K.IMEART AS Ime_na_artikal_________, K.EDMERA AS EdM, T.PROCOSN AS DDV_, K.DOGCENA AS Gol_cena FROM KatArt K LEFT OUTER JOIN Tarifi T ON K.Sifra_Tar = T.Sifra_Tar', '', 'K.IMEART', 'CAST(K.SIFRA_ART AS INTEGER),', ''),
    ('KOMINT', 'Komintenti', 'SELECT Sifra_Kup AS Sifra, ImeKup AS Ime_na_komintent________, SMesto AS Mesto_______ FROM Komint', '', 'ImeKup', 'CAST(Sifra_Kup AS INTEGER),', ''),
    ('ORGED', 'Organizacioni edinici', 'SELECT Sifra_OE AS Sifra, ImeOrg AS Ime_______________ FROM OrgEd', '', 'ImeOrg', 'Sifra_OE,', ''),
    ('TIPDOK', 'Tipovi dokumenti', 'SELECT Sifra_Dok AS Sifra, ImeDok AS Ime_______________ FROM TipDok', '', 'ImeDok', 'Sifra_Dok,', ''),
    ('TIPNAL', 'Tipovi nalozi', 'SELECT Sifra_Nal AS Sifra, ImeNal AS Ime_______________ FROM TipNal', '', 'ImeNal', 'Sifra_Nal,', ''),
    ('TIPNARAC', 'Tipovi naracki', 'SELECT Sifra_Nar AS Sifra, ImeNar AS Ime_______________ FROM TipNarac', '', 'ImeNar', 'Sifra_Nar,', ''),
    ('TARIFI', 'Tarifi', 'SELECT Sifra_Tar AS Sifra, ImeTar AS Ime_______________, ProcOsn AS DDV_ FROM Tarifi', '', 'ImeTar', 'CAST(Sifra_Tar AS INTEGER),', ''),
    ('GRUPI', 'Grupi', 'SELECT Sifra_Gr AS Sifra, Ime_Gr AS Ime_______________ FROM Grupi', '', 'Ime_Gr', 'CAST(Sifra_Gr AS INTEGER),', ''),
    ('PODGRUPI', 'Podgrupi', 'SELECT Sifra_Podg AS Sifra, Ime_Podg AS Ime_______________, Sifra_Gr AS Grupa FROM Podgrupi', '', 'Ime_Podg', 'CAST(Sifra_Podg AS INTEGER),', ''),
    ('EDMERILIST', 'Edinici merki', 'SELECT EdMera AS Sifra, ImeEdMera AS Ime_______________ FROM EdMeriList', '', 'ImeEdMera', 'EdMera,', '');

-- Code tables of the Артикли and Комитенти menus kept by their screens (a-grad, a-grnar, a-karakt,
-- a-tipprodmesto, a-golprodmesto, a-fixtekst, a-fixtekst-n): the columns their Baza*.Smesti read,
-- written by SP_Zacuvaj<T> / SP_Izmeni<T>, read by sp_PodigniMatic through Matic_<T>, deleted by
-- SP_BrisiMatic through its trigger, looked up through lkp_<T>. A town keeps its distance and
-- population too. Fiscal texts: codes below 100 in FixTekst, their groups from 100 in FixTekstN.
ALTER TABLE Grad ADD COLUMN Oddalecenost DECIMAL(18,2) DEFAULT 0;
ALTER TABLE Grad ADD COLUMN BrZiteli INT DEFAULT 0;
CREATE TABLE GrNar (Sifra_GrNar INT PRIMARY KEY, ImeGrNar NVARCHAR(50), VlIzlNar NVARCHAR(2), SifNarZatv NVARCHAR(10));
CREATE TABLE Karakterist (Sifra_Karakt INT PRIMARY KEY, ImeKarakt NVARCHAR(50), SkrOzn NVARCHAR(30), MaxDec INT DEFAULT 0, DefVredn DECIMAL(18,4) DEFAULT 0);
CREATE TABLE TipProdMesto (Sif_TipProdM INT PRIMARY KEY, ImeTipProdM NVARCHAR(50));
CREATE TABLE FrizGolemina (Sifra_Golemina INT PRIMARY KEY, ImeGolemina NVARCHAR(50));
CREATE TABLE FixTekst (Sifra_FixTekst INT PRIMARY KEY, Ime_FixTekst NVARCHAR(50), Fix_Tekst NVARCHAR(2000));
CREATE TABLE FixTekstN (Sifra_FixTekst INT PRIMARY KEY, Ime_FixTekst NVARCHAR(50), Fix_Tekst NVARCHAR(2000));
CREATE VIEW Matic_Grad AS SELECT *, Sifra_Grad AS Kluc FROM Grad;
CREATE VIEW Matic_GrNar AS SELECT *, Sifra_GrNar AS Kluc FROM GrNar;
CREATE VIEW Matic_Karakterist AS SELECT *, Sifra_Karakt AS Kluc FROM Karakterist;
CREATE VIEW Matic_TipProdMesto AS SELECT *, Sif_TipProdM AS Kluc FROM TipProdMesto;
CREATE VIEW Matic_FrizGolemina AS SELECT *, Sifra_Golemina AS Kluc FROM FrizGolemina;
CREATE VIEW Matic_FixTekst AS SELECT *, Sifra_FixTekst AS Kluc FROM FixTekst;
CREATE VIEW Matic_FixTekstN AS SELECT *, Sifra_FixTekst AS Kluc FROM FixTekstN;
CREATE TRIGGER Matic_Grad_Brisi INSTEAD OF DELETE ON Matic_Grad BEGIN DELETE FROM Grad WHERE Sifra_Grad = OLD.Kluc; END;
CREATE TRIGGER Matic_GrNar_Brisi INSTEAD OF DELETE ON Matic_GrNar BEGIN DELETE FROM GrNar WHERE Sifra_GrNar = OLD.Kluc; END;
CREATE TRIGGER Matic_Karakterist_Brisi INSTEAD OF DELETE ON Matic_Karakterist BEGIN DELETE FROM Karakterist WHERE Sifra_Karakt = OLD.Kluc; END;
CREATE TRIGGER Matic_TipProdMesto_Brisi INSTEAD OF DELETE ON Matic_TipProdMesto BEGIN DELETE FROM TipProdMesto WHERE Sif_TipProdM = OLD.Kluc; END;
CREATE TRIGGER Matic_FrizGolemina_Brisi INSTEAD OF DELETE ON Matic_FrizGolemina BEGIN DELETE FROM FrizGolemina WHERE Sifra_Golemina = OLD.Kluc; END;
CREATE TRIGGER Matic_FixTekst_Brisi INSTEAD OF DELETE ON Matic_FixTekst BEGIN DELETE FROM FixTekst WHERE Sifra_FixTekst = OLD.Kluc; END;
CREATE TRIGGER Matic_FixTekstN_Brisi INSTEAD OF DELETE ON Matic_FixTekstN BEGIN DELETE FROM FixTekstN WHERE Sifra_FixTekst = OLD.Kluc; END;
CREATE VIEW lkp_GrNar AS SELECT Sifra_GrNar AS Sifra, ImeGrNar AS Ime, '' AS Ime2 FROM GrNar;
CREATE VIEW lkp_Karakterist AS SELECT Sifra_Karakt AS Sifra, ImeKarakt AS Ime, '' AS Ime2 FROM Karakterist;
CREATE VIEW lkp_TipProdMesto AS SELECT Sif_TipProdM AS Sifra, ImeTipProdM AS Ime, '' AS Ime2 FROM TipProdMesto;
CREATE VIEW lkp_FrizGolemina AS SELECT Sifra_Golemina AS Sifra, ImeGolemina AS Ime, '' AS Ime2 FROM FrizGolemina;
CREATE VIEW lkp_FixTekst AS SELECT Sifra_FixTekst AS Sifra, Ime_FixTekst AS Ime, '' AS Ime2 FROM FixTekst;
CREATE VIEW lkp_FixTekstN AS SELECT Sifra_FixTekst AS Sifra, Ime_FixTekst AS Ime, '' AS Ime2 FROM FixTekstN;

-- Client marks KDrugo1..7 (a-kdr1, a-kdr2, a-kdr3, a-podel4 .. a-podel7, saved by SP_ZacuvajKDrugo<n>
-- / SP_IzmeniKDrugo<n>): the extra columns their Baza*.Smesti read.
ALTER TABLE KDrugo1 ADD COLUMN Kompr NVARCHAR(10);
ALTER TABLE KDrugo1 ADD COLUMN Cena DECIMAL(18,4) DEFAULT 0;
ALTER TABLE KDrugo2 ADD COLUMN SlobRabat NVARCHAR(1);
ALTER TABLE KDrugo4 ADD COLUMN Denovi DECIMAL(18,4) DEFAULT 0;
ALTER TABLE KDrugo4 ADD COLUMN Uces DECIMAL(18,4) DEFAULT 0;

-- Payment orders abroad (a-1450, MaskDoznaki: SP_ZacuvajDoznaka / SP_IzmeniDoznaki, read by
-- sp_PodigniMatic through Matic_Doznaki, whose key BazaDoznaki.Smesti reads as BrojDoznaka; looked
-- up through lkp_Doznaki): wtrg.sql keeps the number and a description; these are the order's
-- other columns, one a parameter of the save procedures.
ALTER TABLE Doznaki ADD COLUMN Sif_Nalogodav; ALTER TABLE Doznaki ADD COLUMN Sif_Banka;
ALTER TABLE Doznaki ADD COLUMN Nalog_Opis; ALTER TABLE Doznaki ADD COLUMN Nalog_Broj;
ALTER TABLE Doznaki ADD COLUMN Nac_Plak; ALTER TABLE Doznaki ADD COLUMN Nac_Plak_Sifra;
ALTER TABLE Doznaki ADD COLUMN Vo_Korist; ALTER TABLE Doznaki ADD COLUMN Vo_Korist_Sifra;
ALTER TABLE Doznaki ADD COLUMN Koja_Banka; ALTER TABLE Doznaki ADD COLUMN Koja_Banka_Sifra;
ALTER TABLE Doznaki ADD COLUMN KojaVal; ALTER TABLE Doznaki ADD COLUMN Dat_Dosp;
ALTER TABLE Doznaki ADD COLUMN Sif_Osn1; ALTER TABLE Doznaki ADD COLUMN Sif_Osn2;
ALTER TABLE Doznaki ADD COLUMN Sif_Osn3; ALTER TABLE Doznaki ADD COLUMN Sif_Osn4;
ALTER TABLE Doznaki ADD COLUMN Sif_Osn5; ALTER TABLE Doznaki ADD COLUMN Br_Dok1;
ALTER TABLE Doznaki ADD COLUMN Br_Dok2; ALTER TABLE Doznaki ADD COLUMN Br_Dok3;
ALTER TABLE Doznaki ADD COLUMN Br_Dok4; ALTER TABLE Doznaki ADD COLUMN Br_Dok5;
ALTER TABLE Doznaki ADD COLUMN Opis_Tr1; ALTER TABLE Doznaki ADD COLUMN Opis_Tr2;
ALTER TABLE Doznaki ADD COLUMN Opis_Tr3; ALTER TABLE Doznaki ADD COLUMN Opis_Tr4;
ALTER TABLE Doznaki ADD COLUMN Opis_Tr5; ALTER TABLE Doznaki ADD COLUMN Izn_Val1;
ALTER TABLE Doznaki ADD COLUMN Izn_Val2; ALTER TABLE Doznaki ADD COLUMN Izn_Val3;
ALTER TABLE Doznaki ADD COLUMN Izn_Val4; ALTER TABLE Doznaki ADD COLUMN Izn_Val5;
ALTER TABLE Doznaki ADD COLUMN Zabeleska; ALTER TABLE Doznaki ADD COLUMN TrosNaBanki;
ALTER TABLE Doznaki ADD COLUMN MestoDatum1450; ALTER TABLE Doznaki ADD COLUMN Rok_Do;
ALTER TABLE Doznaki ADD COLUMN Pos_Zabel; ALTER TABLE Doznaki ADD COLUMN Pod_Firma;
ALTER TABLE Doznaki ADD COLUMN Mesto; ALTER TABLE Doznaki ADD COLUMN Br_Akr;
ALTER TABLE Doznaki ADD COLUMN Datum; ALTER TABLE Doznaki ADD COLUMN Vo;
ALTER TABLE Doznaki ADD COLUMN NeOtpAkr; ALTER TABLE Doznaki ADD COLUMN OtpAkr;
ALTER TABLE Doznaki ADD COLUMN KonfAkr; ALTER TABLE Doznaki ADD COLUMN NeKonfAkr;
ALTER TABLE Doznaki ADD COLUMN PrenAkr; ALTER TABLE Doznaki ADD COLUMN NePrenAkr;
ALTER TABLE Doznaki ADD COLUMN StrBanka; ALTER TABLE Doznaki ADD COLUMN ImeKor;
ALTER TABLE Doznaki ADD COLUMN So_Sto; ALTER TABLE Doznaki ADD COLUMN MestoTov;
ALTER TABLE Doznaki ADD COLUMN NajkasnoDo; ALTER TABLE Doznaki ADD COLUMN Prevoz_Do;
ALTER TABLE Doznaki ADD COLUMN Delumno; ALTER TABLE Doznaki ADD COLUMN Pretovar;
ALTER TABLE Doznaki ADD COLUMN NacPlak; ALTER TABLE Doznaki ADD COLUMN Prez_Dok;
ALTER TABLE Doznaki ADD COLUMN StrJaz; ALTER TABLE Doznaki ADD COLUMN FOB;
ALTER TABLE Doznaki ADD COLUMN C_F; ALTER TABLE Doznaki ADD COLUMN CIF;
ALTER TABLE Doznaki ADD COLUMN Dena_Rok; ALTER TABLE Doznaki ADD COLUMN Proviz_Tr_Str;
ALTER TABLE Doznaki ADD COLUMN MestoDatum1451; ALTER TABLE Doznaki ADD COLUMN Kontakt;
ALTER TABLE Doznaki ADD COLUMN MestoRok; ALTER TABLE Doznaki ADD COLUMN Posl_Dat_Ispor;
ALTER TABLE Doznaki ADD COLUMN AkrPoVid; ALTER TABLE Doznaki ADD COLUMN AkrSoNeg;
ALTER TABLE Doznaki ADD COLUMN AkrOdl; ALTER TABLE Doznaki ADD COLUMN AkrOdlDena;
ALTER TABLE Doznaki ADD COLUMN AkrOdlOpis; ALTER TABLE Doznaki ADD COLUMN AkrSoKomb;
ALTER TABLE Doznaki ADD COLUMN AkrSoKombOpis; ALTER TABLE Doznaki ADD COLUMN MestoPriem;
ALTER TABLE Doznaki ADD COLUMN MestoIstov; ALTER TABLE Doznaki ADD COLUMN Otstap;
ALTER TABLE Doznaki ADD COLUMN OtstapProc; ALTER TABLE Doznaki ADD COLUMN OpisProf;
ALTER TABLE Doznaki ADD COLUMN OpisDog; ALTER TABLE Doznaki ADD COLUMN OpisDrugo;
ALTER TABLE Doznaki ADD COLUMN OpisDrugoBr; ALTER TABLE Doznaki ADD COLUMN OpisDrugoDatum;
ALTER TABLE Doznaki ADD COLUMN DrugoProvOpis; ALTER TABLE Doznaki ADD COLUMN BankObezbed;
ALTER TABLE Doznaki ADD COLUMN Nal_Sifra_Ban; ALTER TABLE Doznaki ADD COLUMN Prim_Sifra_Ban;
ALTER TABLE Doznaki ADD COLUMN Sifra_Kup_Za; ALTER TABLE Doznaki ADD COLUMN Ime1Nalog;
ALTER TABLE Doznaki ADD COLUMN Adr1Nalog; ALTER TABLE Doznaki ADD COLUMN Adr2Nalog;
ALTER TABLE Doznaki ADD COLUMN IBan1Nalog; ALTER TABLE Doznaki ADD COLUMN IBan2Nalog;
ALTER TABLE Doznaki ADD COLUMN Ime1Banka; ALTER TABLE Doznaki ADD COLUMN Adr1Banka;
ALTER TABLE Doznaki ADD COLUMN Adr2Banka; ALTER TABLE Doznaki ADD COLUMN IBan1Banka;
ALTER TABLE Doznaki ADD COLUMN IBan2Banka; ALTER TABLE Doznaki ADD COLUMN Ime1Kup;
ALTER TABLE Doznaki ADD COLUMN Adr1Kup; ALTER TABLE Doznaki ADD COLUMN Adr2Kup;
ALTER TABLE Doznaki ADD COLUMN IBan1Kup; ALTER TABLE Doznaki ADD COLUMN Ime1KBanka;
ALTER TABLE Doznaki ADD COLUMN Adr1KBanka; ALTER TABLE Doznaki ADD COLUMN Adr2KBanka;
ALTER TABLE Doznaki ADD COLUMN IBan1KBanka; ALTER TABLE Doznaki ADD COLUMN MestoPec;
ALTER TABLE Doznaki ADD COLUMN DatumPec; ALTER TABLE Doznaki ADD COLUMN MatBrNalog;
ALTER TABLE Doznaki ADD COLUMN MatBrBanka;
CREATE VIEW Matic_Doznaki AS SELECT *, Broj_Doznaka AS BrojDoznaka, Broj_Doznaka AS Kluc FROM Doznaki;
CREATE TRIGGER Matic_Doznaki_Brisi INSTEAD OF DELETE ON Matic_Doznaki BEGIN DELETE FROM Doznaki WHERE Broj_Doznaka = OLD.Kluc; END;
CREATE VIEW lkp_Doznaki AS SELECT Broj_Doznaka AS Sifra, IFNULL(Vo_Korist, Opis) AS Ime, '' AS Ime2 FROM Doznaki;
