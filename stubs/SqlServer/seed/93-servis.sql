-- Seed of service work orders, vehicles and transport, loans and
-- cheques, code tables of divisions. Each table below belongs to the screens named beside it.

-- Kinds of transport (a-vidvozila: a-vnes_vidvozila MaskvidVozila / BazaVidVozila, read through
-- sp_PodigniMatic 'VidVozila') and the allowance per kind and distance (a-cen_vidvozila,
-- MaskCenVidVoz / BazaCenVidVoz). Codes are alphanumeric (Kluc keeps them as typed).
CREATE TABLE VidVozila (Sifra_Vid_Voz NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, Ime_Vid_Voz NVARCHAR(40));
CREATE TABLE CenVidVozila (Sifra_Vid_Voz NVARCHAR(20) COLLATE NOCASE, KM INT, Cena DECIMAL(18,4));
CREATE VIEW lkp_VidVozila AS SELECT Sifra_Vid_Voz AS Sifra, Ime_Vid_Voz AS Ime, '' AS Ime2 FROM VidVozila;
CREATE VIEW Matic_VidVozila AS SELECT *, Sifra_Vid_Voz AS Kluc FROM VidVozila;
CREATE TRIGGER Matic_VidVozila_Brisi INSTEAD OF DELETE ON Matic_VidVozila BEGIN DELETE FROM VidVozila WHERE Sifra_Vid_Voz = OLD.Kluc; END;
INSERT INTO VidVozila VALUES ('KAM', 'Kamion');
INSERT INTO CenVidVozila VALUES ('KAM', 100, 1500), ('KAM', 300, 4000);

-- Cheques received (a-vnes_cekovi, MaskCekovi / BazaCekovi): one entry per day and bank account
-- (BankSmetki, the firm's accounts), its cheques with their bank (Banki).
CREATE TABLE Banki (Sifra_Ban INT PRIMARY KEY, ImeBanka NVARCHAR(40));
CREATE TABLE BankSmetki (KojaSmetka NVARCHAR(2) PRIMARY KEY COLLATE NOCASE, ImeSmetka NVARCHAR(50), ZiroSka NVARCHAR(20));
CREATE VIEW lkp_Banki AS SELECT Sifra_Ban AS Sifra, ImeBanka AS Ime, '' AS Ime2 FROM Banki;
CREATE VIEW lkp_BankSmetki AS SELECT KojaSmetka AS Sifra, ImeSmetka AS Ime, ZiroSka AS Ime2 FROM BankSmetki;
INSERT INTO Banki VALUES (300, 'Komercijalna banka'), (210, 'NLB banka');
INSERT INTO BankSmetki VALUES ('1', 'Ziro smetka', '300000000012345');
CREATE TABLE Cekovi (
    Datum_Vnes DATE, KojaSmetka NVARCHAR(2) COLLATE NOCASE, Br_Cek NVARCHAR(20), Br_Tekovna NVARCHAR(30),
    Dat_Dosp DATETIME, Iznos DECIMAL(18,2), Sifra_Ban INT, Opis NVARCHAR(100)
);
INSERT INTO Cekovi VALUES ('2026-12-01', '1', '1001', '210-00001', '2026-12-31 00:00:00', 1200, '210', 'Kupuvac 000001');

-- The characteristics of a seventh mark of articles (a-podel_art7, BazaDrugoX list 7), removed
-- through sp_BrisiMatic 'TIPKARAKT' by the mark's code before they are written again.
CREATE TABLE TipKarakt (Sifra_7 INT, Sifra_Karakt INT);
CREATE VIEW Matic_TIPKARAKT AS SELECT *, Sifra_7 AS Kluc FROM TipKarakt;
CREATE TRIGGER Matic_TIPKARAKT_Brisi INSTEAD OF DELETE ON Matic_TIPKARAKT BEGIN DELETE FROM TipKarakt WHERE Sifra_7 = OLD.Kluc; END;

-- Loans to card holders (a-kredit, MaskKredit / BazaKredit): the loan by unit and number, the
-- articles bought on it and its instalments (KreditTransakc). Its holders are the loyalty card
-- holders (KartKor, wtrg.sql; holder 00000001 and lkp_KartKor in 50-prodazba.sql). Loan statuses
-- and kinds of reminder are code tables of their own (a-kreditstatus, a-kredittipopomena).
CREATE TABLE KreditStatus (Status_Kredit INT PRIMARY KEY, ImeStatusKredit NVARCHAR(30), DaliZatvoren NCHAR(1));
CREATE VIEW lkp_KreditStatus AS SELECT Status_Kredit AS Sifra, ImeStatusKredit AS Ime, '' AS Ime2 FROM KreditStatus;
CREATE VIEW Matic_KreditStatus AS SELECT *, Status_Kredit AS Kluc FROM KreditStatus;
CREATE TRIGGER Matic_KreditStatus_Brisi INSTEAD OF DELETE ON Matic_KreditStatus BEGIN DELETE FROM KreditStatus WHERE Status_Kredit = OLD.Kluc; END;
CREATE TABLE KreditTipOpomena (Tip_Opomena INT PRIMARY KEY, ImeTipOpomena NVARCHAR(30));
CREATE VIEW lkp_KreditTipOpomena AS SELECT Tip_Opomena AS Sifra, ImeTipOpomena AS Ime, '' AS Ime2 FROM KreditTipOpomena;
CREATE VIEW Matic_KreditTipOpomena AS SELECT *, Tip_Opomena AS Kluc FROM KreditTipOpomena;
CREATE TRIGGER Matic_KreditTipOpomena_Brisi INSTEAD OF DELETE ON Matic_KreditTipOpomena BEGIN DELETE FROM KreditTipOpomena WHERE Tip_Opomena = OLD.Kluc; END;
INSERT INTO KreditStatus VALUES (1, 'Redovno', 'N'), (9, 'Zatvoren', 'D');
CREATE TABLE Kredit (
    Sifra_oe INT, Broj_kredit INT, Sifra_Kor NVARCHAR(20), Datum_Kredit DATETIME, DatumPoc_Kredit DATETIME,
    Broj_rati INT, VkupenProcQualerex DECIMAL(9,4), Nacin_presm INT, VkupnaGlavnica DECIMAL(18,2),
    VkupnaKamata DECIMAL(18,2), PlatenoVednas DECIMAL(18,2), Kurs DECIMAL(18,4), OpisKredit NVARCHAR(100),
    Status_kredit INT, Datum_Sud DATETIME, Datum_posl_opomena DATETIME, Datum_Status DATETIME,
    Tip_posl_Opomena INT, Datum_odzemeno DATETIME, ProcQualerex DECIMAL(9,4),
    PRIMARY KEY (Sifra_oe, Broj_kredit)
);
CREATE TABLE KreditStavki (
    Sifra_oe INT, Broj_kredit INT, Rbr_KredArt INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Kolic DECIMAL(18,4),
    DokCena DECIMAL(18,4), POsnPren DECIMAL(9,2), Sifra_Oe_Dokr INT, Sifra_Dok_Dokr INT, Broj_Dok_Dokr INT
);
CREATE TABLE KreditTransakc (
    Sifra_oe INT, Broj_kredit INT, Rbr_KreditTrans INT, Dolzi DECIMAL(18,2), Pobaruva DECIMAL(18,2),
    Kurs DECIMAL(18,4), Datum_Dosp DATETIME, Datum_Kontra DATETIME, Plateno_Dolzi DECIMAL(18,2),
    Plateno_Pobaruva DECIMAL(18,2)
);

-- Vehicles (a-vozila, MaskVozila / BazaVozila): a vehicle is an article of the catalogue (KatArt,
-- saved through the article procedures) with its vehicle columns in Vozila.
CREATE TABLE Vozila (
    Sifra_Art NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, KomOznaka, VarijIzvedba, Kateg_ESE, Kateg_MKS, BrSasija, BrMotor, GodProiz, GodModel, SilaMotor, KubiciMotor, Nosivost, MasaKgr, Dolzina, Sirina, Visina, Rastoj_Oski, Optovar_Oski1, Optovar_Oski2, BrojOskiPrikl, MaxMasaPrikl1, MaxMasaPrikl2, DozvPnevm1, DozvPnevm2, MestaSedenje, MestaStoenje, MestaLezenje, MaxBrzina, Registracija, TehnOznaka, BrojVrati, Sopstvenik, Adresa, Telefon, Datum_Garanc, OznakaOdobr, PotvrdaSoobr, DozvPnevm, TipMotor, VrteziMin, VrteziBucava, Bucava, Sila_Masa, CO2, Poc_KM, Poteklo, Sifra_Kup
);
CREATE VIEW lkp_Vozila AS SELECT v.Sifra_Art AS Sifra, k.ImeArt AS Ime, v.Registracija AS Ime2 FROM Vozila v JOIN KatArt k ON k.Sifra_Art = v.Sifra_Art;

-- Service work orders (a-servis_rn_priem / a-servis_rn_zatv, MaskRabNServis on the work orders of
-- 90-proizvodstvo.sql): the parts used on an order are kept as a cost document of the order,
-- numbered as the order, of type proiz_tipd_trosok in unit proiz_org_trosok (the requisition type 50
-- of production, unit 1).
UPDATE Konfig SET proiz_tipd_trosok = 50, proiz_org_trosok = 1;

-- Projects (a-proekt, MaskProekt / BazaProekt; the table is in wtrg.sql with its code and name):
-- their clients, contact, dates and subject, read through sp_PodigniMatic 'Proekt'.
ALTER TABLE Proekt ADD COLUMN Sifra_Kup NVARCHAR(10);
ALTER TABLE Proekt ADD COLUMN Sifra_Kup2 NVARCHAR(10);
ALTER TABLE Proekt ADD COLUMN ImeKontakt NVARCHAR(50);
ALTER TABLE Proekt ADD COLUMN Datum_Otv DATETIME;
ALTER TABLE Proekt ADD COLUMN Datum_Ocek_Zatv DATETIME;
ALTER TABLE Proekt ADD COLUMN OpisPredmet NVARCHAR(200);
ALTER TABLE Proekt ADD COLUMN Datum_Zavrseno DATETIME;
ALTER TABLE Proekt ADD COLUMN Zatvoreno NCHAR(1);
CREATE VIEW lkp_Proekt AS SELECT Broj_Proekt AS Sifra, ImeProekt AS Ime, '' AS Ime2 FROM Proekt;
CREATE VIEW Matic_Proekt AS SELECT p.*, p.Broj_Proekt AS Kluc,
    (SELECT ImeKup FROM Komint k WHERE k.Sifra_Kup = p.Sifra_Kup) AS ImeKup,
    (SELECT ImeKup FROM Komint k WHERE k.Sifra_Kup = p.Sifra_Kup2) AS ImeKup2
FROM Proekt p;
CREATE TRIGGER Matic_Proekt_Brisi INSTEAD OF DELETE ON Matic_Proekt BEGIN DELETE FROM Proekt WHERE Broj_Proekt = OLD.Kluc; END;

-- Interest rates (a-kstapki, MaskKStapki / BazaKStapki): the yearly rates valid from a date.
CREATE TABLE KStapki (Datum_Od DATE PRIMARY KEY, God_Real_St DECIMAL(9,4), God_Reval_St DECIMAL(9,4));
INSERT INTO KStapki VALUES ('2026-01-01', 10.5, 0);

-- Journal of events (a-vnes_dnev, MaskDnevAkt / BazaDnevAkt; the table is in wtrg.sql with its
-- number and text, which SP_lkpSleden_Dnevnik lists): the client, the event and the next one.
ALTER TABLE Dnevnik ADD COLUMN Sifra_Kup NVARCHAR(10);
ALTER TABLE Dnevnik ADD COLUMN Datum_Akt DATETIME;
ALTER TABLE Dnevnik ADD COLUMN Datum_SlAkt DATETIME;
ALTER TABLE Dnevnik ADD COLUMN Tip_Akt NVARCHAR(10);
ALTER TABLE Dnevnik ADD COLUMN Tip_SlAkt NVARCHAR(10);
ALTER TABLE Dnevnik ADD COLUMN Opis_Akt NVARCHAR(500);
ALTER TABLE Dnevnik ADD COLUMN Opis_SlAkt NVARCHAR(500);
ALTER TABLE Dnevnik ADD COLUMN DodadenOd NVARCHAR(30);

-- Route plans (a-rutiplan, MaskRutiPlan / BazaRutiPlan): a salesman's clients in visiting order
-- for a weekday (1-7), valid from a date.
CREATE TABLE RutiPlan (Sifra_Pat NVARCHAR(10), Datum_Od DATE, DenOdNedela NVARCHAR(1), Rbr INT, Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Obj INT);

-- Clients given to salesmen (a-komintpat, MaskKomintPat / BazaKomintPat), with an object of the
-- client where one is named.
CREATE TABLE KomintPat (Sifra_Pat NVARCHAR(10), Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Obj INT);

-- Merchandising (a-merchandise): the positions a merchandiser records at a client's shop
-- (a-mcpozicii, MaskMCKatPoz / BazaMCKatPoz; kind I a number within limits, C a value of its
-- list) and each position's list of values (a-mclisti, MaskMCLista / BazaMCLista).
CREATE TABLE MCKatPozicija (Sif_MCPozicija INT PRIMARY KEY, ImeMCPozicija NVARCHAR(50), SkrImeMCPozicija NVARCHAR(10), Tip NCHAR(1), DozvVredC NVARCHAR(300), DozvVredNOd DECIMAL(18,2), DozvVredNDo DECIMAL(18,2));
CREATE VIEW lkp_MCKatPozicija AS SELECT Sif_MCPozicija AS Sifra, ImeMCPozicija AS Ime, SkrImeMCPozicija AS Ime2 FROM MCKatPozicija;
CREATE TABLE MCLista (Sif_MCPozicija INT, Br_MCLista INT, ImeMCLista NVARCHAR(50), SkrImeMCLista NVARCHAR(10), Rbr INT, Aktiven NCHAR(1), PRIMARY KEY (Sif_MCPozicija, Br_MCLista));
INSERT INTO MCKatPozicija VALUES (1, 'Polica', 'POL', 'C', '', 0, 0);

-- Client-type groups (a-gtipkup, MaskTipKup / BazaGTipKup; the table and its lookup are in
-- wtrg.sql): the record view sp_PodigniMatic 'GTipKup' reads, and its delete.
CREATE VIEW Matic_Gtipkup AS SELECT *, TipKup AS Kluc FROM Gtipkup;
CREATE TRIGGER Matic_Gtipkup_Brisi INSTEAD OF DELETE ON Matic_Gtipkup BEGIN DELETE FROM Gtipkup WHERE TipKup = OLD.Kluc; END;

-- The articles' hierarchy above the groups (a-sm-artpom): assortments (a-asortiman, BazaAsortiman)
-- and their areas (a-oblast, BazaOblast), and the kinds of article by how they are kept
-- (a-tipartzal, BazaTipArtZal; KatArt.Sifra_TipArtZal).
CREATE TABLE Asortiman (Sifra_Asort INT PRIMARY KEY, Ime_Asort NVARCHAR(100));
CREATE VIEW lkp_Asortiman AS SELECT Sifra_Asort AS Sifra, Ime_Asort AS Ime, '' AS Ime2 FROM Asortiman;
CREATE TABLE Oblast (Sifra_Oblast INT PRIMARY KEY, Ime_Oblast NVARCHAR(100), Sifra_Asort INT);
CREATE VIEW lkp_Oblast AS SELECT Sifra_Oblast AS Sifra, Ime_Oblast AS Ime, '' AS Ime2 FROM Oblast;
CREATE TABLE TipArtZal (
    Sifra_TipArtZal INT PRIMARY KEY, Ime_TipArtZal NVARCHAR(20), ImaNabCena NCHAR(1), ImaProdCena NCHAR(1),
    SeVodiZalihaMag NCHAR(1), SeVodiZalihaProd NCHAR(1), SeVodiZalihaRez1 NCHAR(1), SeVodiZalihaRez2 NCHAR(1)
);
CREATE VIEW lkp_TipArtZal AS SELECT Sifra_TipArtZal AS Sifra, Ime_TipArtZal AS Ime, '' AS Ime2 FROM TipArtZal;

-- Cost code tables (a-trosok): cost centres (a-trosokmesto, BazaTrosokMesto), kinds of cost
-- (a-trosokvid, BazaTrosokVid) and the fourth kinds (a-trosok4tip, BazaTrosok4Tip), read through
-- sp_PodigniMatic and removed through SP_BrisiMatic.
-- TrosokMesto with its lookup and Matic_ views: 91-planiranje.sql.
CREATE TABLE TrosokVid (Sifra_TrosV INT PRIMARY KEY, ImeTrosV NVARCHAR(30), Tip NCHAR(1));
CREATE VIEW lkp_TrosokVid AS SELECT Sifra_TrosV AS Sifra, ImeTrosV AS Ime, '' AS Ime2 FROM TrosokVid;
CREATE VIEW Matic_TrosokVid AS SELECT *, Sifra_TrosV AS Kluc FROM TrosokVid;
CREATE TRIGGER Matic_TrosokVid_Brisi INSTEAD OF DELETE ON Matic_TrosokVid BEGIN DELETE FROM TrosokVid WHERE Sifra_TrosV = OLD.Kluc; END;
CREATE TABLE Trosok4Tip (Sifra_4Tros INT PRIMARY KEY, Ime4Tros NVARCHAR(50));
CREATE VIEW lkp_Trosok4Tip AS SELECT Sifra_4Tros AS Sifra, Ime4Tros AS Ime, '' AS Ime2 FROM Trosok4Tip;
CREATE VIEW Matic_Trosok4Tip AS SELECT *, Sifra_4Tros AS Kluc FROM Trosok4Tip;
CREATE TRIGGER Matic_Trosok4Tip_Brisi INSTEAD OF DELETE ON Matic_Trosok4Tip BEGIN DELETE FROM Trosok4Tip WHERE Sifra_4Tros = OLD.Kluc; END;

-- Locations of sale of the org units (a-lokorg, MaskLokOrg / BazaLokOrg; OrgEd.Sifra_LokOrg).
CREATE TABLE LokOrg (Sifra_LokOrg INT PRIMARY KEY, ImeLokOrg NVARCHAR(100), GrpLokOrg NVARCHAR(20));
CREATE VIEW lkp_LokOrg AS SELECT Sifra_LokOrg AS Sifra, ImeLokOrg AS Ime, GrpLokOrg AS Ime2 FROM LokOrg;

-- Service work orders of unit 94 (seed/94-menadzment.sql) for the car service toolbar's review
-- (a-autoauto .. a-servis_auto-zatv, sp_Pregl_RabNal_Servis): 94/1 a car of client 000001 taken in
-- and still open, 94/2 one under guarantee, closed.
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Zatv, Opis, Sifra_Kup, ImeKlient, Garancija, Sifra_Proiz, Pomosen)
VALUES (94, 1, '2026-12-03 00:00:00', NULL, 'Zamena na kocnici', '000001', 'Marko', 'N', '002001', 'N'),
       (94, 2, '2026-12-04 00:00:00', '2026-12-05 00:00:00', 'Servis po garancija', '000001', 'Ana', 'D', '002001', 'N');

-- The reviews of the divisions of clients (a-pregl_podkom: client-type groups, marks KDrugo1-7)
-- and of articles (a-pregl_podart: marks Drugo1-7), PodgBezParam through sp_Matic_Pregled: each
-- table's code and name. One client-type group to review.
CREATE VIEW MaticPregled_Podelbi AS
SELECT 'Gtipkup' AS Tabela, Sifra, Ime FROM lkp_Gtipkup
UNION ALL SELECT 'KDrugo1', Sifra, Ime FROM lkp_KDrugo1 UNION ALL SELECT 'KDrugo2', Sifra, Ime FROM lkp_KDrugo2
UNION ALL SELECT 'KDrugo3', Sifra, Ime FROM lkp_KDrugo3 UNION ALL SELECT 'KDrugo4', Sifra, Ime FROM lkp_KDrugo4
UNION ALL SELECT 'KDrugo5', Sifra, Ime FROM lkp_KDrugo5 UNION ALL SELECT 'KDrugo6', Sifra, Ime FROM lkp_KDrugo6
UNION ALL SELECT 'KDrugo7', Sifra, Ime FROM lkp_KDrugo7
UNION ALL SELECT 'Drugo1', Sifra, Ime FROM lkp_Drugo1 UNION ALL SELECT 'Drugo2', Sifra, Ime FROM lkp_Drugo2
UNION ALL SELECT 'Drugo3', Sifra, Ime FROM lkp_Drugo3 UNION ALL SELECT 'Drugo4', Sifra, Ime FROM lkp_Drugo4
UNION ALL SELECT 'Drugo5', Sifra, Ime FROM lkp_Drugo5 UNION ALL SELECT 'Drugo6', Sifra, Ime FROM lkp_Drugo6
UNION ALL SELECT 'Drugo7', Sifra, Ime FROM lkp_Drugo7;
INSERT INTO Gtipkup (TipKup, ImeTipKup) VALUES ('M', 'Maloprodazba');

-- User-defined financial tables (a-fittab: the definition a-fitab, MaskFiTab / BazaFiTab, and its
-- review a-pregl_def_fitab): the header, its rows, the accounts a row takes its amount from and the
-- rows a sum row adds.
CREATE TABLE FiTabela (FiID INT PRIMARY KEY, Ime NVARCHAR(40), Ime2 NVARCHAR(40), Kto_Anal_Raspr NVARCHAR(10), Egzaktno_KtoRaspr NCHAR(1));
CREATE VIEW lkp_FiTabela AS SELECT FiID AS Sifra, Ime AS Ime, Ime2 AS Ime2 FROM FiTabela;
CREATE TABLE FiStavki (FiID INT, RbrFi INT, Opis NVARCHAR(100), Sifra_OE INT, Sifra_GrOrg NVARCHAR(6), OdKade NVARCHAR(10), Znak NCHAR(1), Sifra NVARCHAR(20));
CREATE TABLE FiKonta (
    FiID INT, RbrFi INT, Kto_Anal NVARCHAR(10), Egzaktno_Kto NCHAR(1), TekPocVk NCHAR(1), D_P_SD_SP NVARCHAR(2), Raspredelba NCHAR(1),
    Znak NCHAR(1), Sifra_Div INT, Sifra_TrosM INT, Sifra_FiRsp NVARCHAR(10), Procent DECIMAL(9,2)
);
CREATE TABLE FiZbir (FiID INT, RbrFi INT, OdRbrFi INT, Znak NCHAR(1));

-- The chart of accounts above the analytic accounts (a-sm-drgpom): classes (a-klas, BazaKlas) and
-- synthetic accounts (a-sint, BazaSint; Anal.Kto_Sint), read through sp_PodigniMatic.
CREATE TABLE Klas (Kto_Klas NVARCHAR(1) PRIMARY KEY COLLATE NOCASE, ImeKlasa NVARCHAR(100), ImeKlasa2 NVARCHAR(40), SImeKlasa NVARCHAR(40), SImeKlasa2 NVARCHAR(40), Str_Kto NVARCHAR(10));
CREATE VIEW lkp_Klas AS SELECT Kto_Klas AS Sifra, ImeKlasa AS Ime, ImeKlasa2 AS Ime2 FROM Klas;
CREATE VIEW Matic_Klas AS SELECT *, Kto_Klas AS Kluc FROM Klas;
CREATE TRIGGER Matic_Klas_Brisi INSTEAD OF DELETE ON Matic_Klas BEGIN DELETE FROM Klas WHERE Kto_Klas = OLD.Kluc; END;
CREATE TABLE Sint (Kto_Sint NVARCHAR(3) PRIMARY KEY COLLATE NOCASE, ImeSint NVARCHAR(100), ImeSint2 NVARCHAR(40), SImeSint NVARCHAR(40), SImeSint2 NVARCHAR(40), Str_Kto NVARCHAR(10));
CREATE VIEW lkp_Sint AS SELECT Kto_Sint AS Sifra, ImeSint AS Ime, ImeSint2 AS Ime2 FROM Sint;
CREATE VIEW Matic_Sint AS SELECT *, Kto_Sint AS Kluc FROM Sint;
CREATE TRIGGER Matic_Sint_Brisi INSTEAD OF DELETE ON Matic_Sint BEGIN DELETE FROM Sint WHERE Kto_Sint = OLD.Kluc; END;
-- The merchandisers' records at the clients' shops (a-mcpregtrans, a-mcsostdat): salesman 71 found
-- client 000001's shelf (position 1) low on 2026-12-01 and at eye level on 2026-12-08.
CREATE TABLE MCStavki (Datum DATETIME, Sifra_Pat INT, Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sif_MCPozicija INT, Br_MCLista INT, Vrednost DECIMAL(18,2));
INSERT INTO MCLista VALUES (1, 1, 'Dolu', 'DOL', 1, 'D'), (1, 2, 'Na visina na oci', 'OCI', 2, 'D');
INSERT INTO MCStavki VALUES ('2026-12-01 00:00:00', 71, '000001', 1, 1, NULL), ('2026-12-08 00:00:00', 71, '000001', 1, 2, NULL);
