-- Stand-in for SQL Server, seed part: sales and the register (a-prod, a-rabfisc, a-dnizv_maloprod,
-- a-nar_prod and the order follow-up). Operators with their register login, payment methods, the
-- register's receipts and payments, and the sales menu of the register workstation.

-- Operators (a-prod's login rk_PodigniOperSoLozinka; MaskProd and a-operatori read one through
-- sp_PodigniMatic 'Operatori'). The cashier logs in to the register as the program's user does.
ALTER TABLE Operatori ADD COLUMN Login_Ime NVARCHAR(20) COLLATE NOCASE;
ALTER TABLE Operatori ADD COLUMN Lozinka NVARCHAR(20);
ALTER TABLE Operatori ADD COLUMN Sifra_OE INT;
ALTER TABLE Operatori ADD COLUMN MaxPopust DECIMAL(9,2) DEFAULT 0;
ALTER TABLE Operatori ADD COLUMN Sifra_GrOper NVARCHAR(4) DEFAULT '';
ALTER TABLE Operatori ADD COLUMN Sif_GrOrg NVARCHAR(6) DEFAULT '';
ALTER TABLE Operatori ADD COLUMN Aktiven NCHAR(1) DEFAULT 'D';
INSERT INTO Operatori (Sifra_Oper, Ime_Oper, Login_Ime, Lozinka, Sifra_OE, MaxPopust) VALUES ('1', 'Kasier Eden', 'operator', 'lozinka', 1, 10);
CREATE VIEW lkp_Operatori AS SELECT Sifra_Oper AS Sifra, Ime_Oper AS Ime, '' AS Ime2 FROM Operatori;
CREATE VIEW Matic_Operatori AS SELECT o.*, '' AS ImeGrOper, o.Sifra_Oper AS Kluc FROM Operatori o;

-- Payment methods (a-nacplak: rk_ZacuvajNacPlak, rk_IzmeniNacPlak, SP_BrisiMatic; the register's
-- payment window: rk_podigni_site_nacplak, then each one through sp_PodigniMatic 'NacPlak'). Fisc_Nacin is the fiscal printer's payment code: P cash,
-- D card; F would make the sale an invoice, X or H a sale without a fiscal receipt.
CREATE TABLE NacPlak (
    Sifra_Nac INT PRIMARY KEY,
    ImeNac NVARCHAR(40),
    Fisc_Nacin NVARCHAR(1),
    Interna_Kart NVARCHAR(10) DEFAULT '',
    Gotovina NVARCHAR(1) DEFAULT 'N',
    Pec_Na_Prin NVARCHAR(1) DEFAULT 'N',
    Kopii_Na_Prin INT DEFAULT 0,
    Obrazec_Prin NVARCHAR(10) DEFAULT '',
    MozePoz NVARCHAR(1) DEFAULT 'D',
    MozeNeg NVARCHAR(1) DEFAULT 'D',
    Poveke_Na_Ska NVARCHAR(1) DEFAULT 'D',
    Samo_Pomalo_Ska NVARCHAR(1) DEFAULT 'N',
    Sifra_Oe NVARCHAR(6) DEFAULT '',
    Proc_Kamata DECIMAL(9,2) DEFAULT 0,
    PDA_Ime NVARCHAR(20) DEFAULT '',
    DaliKredit NVARCHAR(1) DEFAULT 'N'
);
INSERT INTO NacPlak (Sifra_Nac, ImeNac, Fisc_Nacin, Gotovina) VALUES (1, 'Gotovina', 'P', 'D');
INSERT INTO NacPlak (Sifra_Nac, ImeNac, Fisc_Nacin, Samo_Pomalo_Ska) VALUES (2, 'Platezna kartica', 'D', 'D');
INSERT INTO NacPlak (Sifra_Nac, ImeNac, Fisc_Nacin, DaliKredit) VALUES (3, 'Kredit', 'N', 'D');
CREATE VIEW lkp_NacPlak AS SELECT Sifra_Nac AS Sifra, ImeNac AS Ime, '' AS Ime2 FROM NacPlak;
CREATE VIEW Matic_NacPlak AS SELECT n.*, '' AS Ime_Int_Kart, '' AS ImeOrg, n.Sifra_Nac AS Kluc FROM NacPlak n;
CREATE TRIGGER Matic_NacPlak_Brisi INSTEAD OF DELETE ON Matic_NacPlak BEGIN DELETE FROM NacPlak WHERE Sifra_Nac = OLD.Kluc; END;

-- The register's receipts (RK_ZacuvajKPromet) and their payments (RK_ZacuvajKPlkProm). A sale
-- saved from the register (BazaDokr.ZacuvajKPromet) keeps its document type in Grp_Kasa and its
-- document number in Departm; Broj_Ska is the receipt's own number. A payment's change is a line
-- of its own with a negative amount.
CREATE TABLE KPromet (
    Sifra_oe INT,
    Grp_Kasa INT,
    BrKasa INT,
    Broj_Ska INT,
    Sifra_Oper NVARCHAR(10),
    Rasknizen NCHAR(1),
    Departm NVARCHAR(20),
    Datum_Evid DATETIME,
    DatumVreme DATETIME,
    BrSmena INT,
    BrMasa INT,
    Pec_Treb INT,
    Pec_Smetka INT,
    Tek_Naracka INT,
    Otvoren NCHAR(1),
    PRIMARY KEY (Sifra_oe, Grp_Kasa, BrKasa, Broj_Ska)
);
CREATE TABLE KPlkProm (
    Sifra_oe INT,
    Grp_Kasa INT,
    BrKasa INT,
    Broj_Ska INT,
    Rbr INT,
    Sifra_Nac INT,
    Iznos DECIMAL(18,2),
    Sifra_Kup NVARCHAR(10),
    Broj_Nac NVARCHAR(20),
    Opis NVARCHAR(60),
    Kamata DECIMAL(18,2)
);

-- The register workstation's menu: WTrgP started with OZN=KASA reads these rows
-- (SP_Podigni_KonfMeniUser @OznPC) instead of the built-in menus. The register sale and the order
-- follow-up are in no built-in menu; the rows make the retail menu (MeniDod57) and the order
-- follow-up (MeniDod31) top menus of their own, with the sales screens beside them.
INSERT INTO KonfMeniUser (Grupa_Kor, OznPC, Rbr, PodMeni, Moznost) VALUES
    (NULL, 'KASA', 1, 'a-malopr', 'a-prod'),
    (NULL, 'KASA', 2, 'a-malopr', 'a-nacplak'),
    (NULL, 'KASA', 3, 'a-malopr', '-'),
    (NULL, 'KASA', 4, 'a-malopr', 'a-dnizv_maloprod'),
    (NULL, 'KASA', 5, 'a-malopr', 'a-rabfisc'),
    (NULL, 'KASA', 6, 'a-malopr', 'a-zatvnal'),
    (NULL, 'KASA', 11, 'a-sled_narac', 'a-nar_prod'),
    (NULL, 'KASA', 12, 'a-sled_narac', 'a-podg_narac'),
    (NULL, 'KASA', 13, 'a-sled_narac', '-'),
    (NULL, 'KASA', 14, 'a-sled_narac', 'a-anal_narac'),
    (NULL, 'KASA', 15, 'a-sled_narac', 'a-sost_narac'),
    (NULL, 'KASA', 16, 'a-sled_narac', 'a-potv_narac'),
    (NULL, 'KASA', 17, 'a-sled_narac', 'a-pregl_narac'),
    (NULL, 'KASA', 21, 'KMeni1Kasa', 'a-prod'),
    (NULL, 'KASA', 22, 'KMeni1Kasa', 'a-dnizv_maloprod'),
    (NULL, 'KASA', 23, 'KMeni1Kasa', 'a-rabfisc'),
    (NULL, 'KASA', 31, 'KMeni2Naracki', 'a-nar_prod'),
    (NULL, 'KASA', 32, 'KMeni2Naracki', 'a-pregl_narac');

-- The register's documents (MaskProd.OdrSifDok: 100 a sale; a bill with a negative total is a
-- return, 101: stock comes back, an output with the sign -, printed as a storno receipt) and the
-- shop's own goods receipt (102), by which the seed puts goods on its shelves. The register's
-- 100 and 101 keep their totals to the two decimals of the fiscal receipt (12).
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok) VALUES
    (101, 'Vrakanje maloprodazba', 10, 'STORNO SMETKA', 'D', 'N', '-', 'I', '1', '1', 'N', 'N', 'D', 'D', 12),
    (102, 'Priem vo maloprodazba', 10, 'PRIEMNICA', 'D', 'N', '+', 'V', '1', '2', 'N', 'N', 'N', 'D', 2);
-- The register prints only the fiscal receipt after a sale: no invoice or delivery note
-- (MaskProd.PecatiTekObjekt, a negative F3Fakt_Malopr).
UPDATE Konfig SET F3Fakt_Malopr = -1;
-- The register works out a bill's total, and the cash and change it takes, before the bill has a
-- type (the type follows the total's sign, MaskProd.OdrSifDok), so to Konfig's zaokr_fra: the two
-- decimals of the fiscal receipt. Types whose Zaokr_Suma_Dok is below 10 take it too.
UPDATE Konfig SET zaokr_fra = 2;
-- A sale can carry a loyalty card: the register's "Fizicko lice (F5)" button asks for the card
-- holder (MaskProd, Konfig kor_vo_dokr 'P').
UPDATE Konfig SET kor_vo_dokr = 'P';
-- Goods on the shop's shelves (unit 1) besides the flour of wtrg.sql: juice and sugar.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200)
VALUES (1, 102, 1, 'V', '2', '000001', '2026-12-01', 'N', 1, 4750);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, POsn, PTar, DanDokCena)
SELECT DokrID, 1, '102', 1, 1, '2026-12-01', '002001', '000001', 'V', 50, 50, 50, 50, 18, '001', 'N' FROM Dokr WHERE Sifra_oe = 1 AND Sifra_dok = 102 AND Broj_dok = 1;
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, POsn, PTar, DanDokCena)
SELECT DokrID, 1, '102', 1, 2, '2026-12-01', '001002', '000001', 'V', 50, 45, 45, 45, 5, '002', 'N' FROM Dokr WHERE Sifra_oe = 1 AND Sifra_dok = 102 AND Broj_dok = 1;

-- A buyer's order (type 55, a-nar_prod) waiting to be delivered, for the order follow-up
-- (a-pregl_narac): flour and juice for the seeded buyer.
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs,
    Uces, Kasa, Rok, SiteTros, Prevoz, Osiguruv, Carina, Spedicija)
VALUES (1, 55, 1, '000001', '2026-12-10', '2026-12-20', 'N', 295, 'D', 'D', 1, 0, 0, 0, 0, 0, 0, 0, 0);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 1, '001001', 4, 55, 55, 5, '002', 0, 'D', 'D', 'kg' FROM Naracki WHERE Sifra_oe = 1 AND Sifra_nar = 55 AND Broj_nar = 1;
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 2, '002001', 1, 75, 75, 18, '001', 0, 'D', 'D', 'l' FROM Naracki WHERE Sifra_oe = 1 AND Sifra_nar = 55 AND Broj_nar = 1;

-- The sales analyses (Продажба: a-nulaprod, a-prod_po_dob, a-brand_pomes, …) group by the articles'
-- supplier (KatArt.Kto) and brand (KatArt.Sifra_drg, DrgPodel): the flour and the sugar are
-- the supplier's cereals, the juice its fruit.
INSERT INTO DrgPodel (Sifra_Drg, Ime) VALUES (1, 'Zitarki'), (2, 'Ovosje');
UPDATE KatArt SET Kto = '000002', Sifra_drg = CASE WHEN Sifra_Art LIKE '001%' THEN 1 ELSE 2 END WHERE Sifra_Art IN ('001001', '001002', '002001');

-- Orders to suppliers (a-sost_narac composes one from sp_AnalizaNaNaracki, a-potv_narac confirms
-- it): type 50 in unit 1 (Konfig rnar_oe, RNar_Dok), stock and sales of unit 1 (rnar_zal).
INSERT INTO TipNarac (Sifra_Nar, ImeNar, Naslov, Plus_Minus, VlIzl, DaliVredn, DaliKolic, Dozv_Neg, Dali_OdZal)
VALUES (50, 'Naracka do dobavuvac', 'NARACKA', '+', 'V', 'D', 'D', 'N', 'N');
UPDATE Konfig SET rnar_oe = '1', RNar_Dok = '50', rnar_zal = '1';

-- Loyalty cards (a-vnes_kor: SP_ZacuvajKartKor, SP_IzmeniKartKor, sp_PodigniKartKor,
-- sp_BrisiKartKor; the holder's card type is read through sp_PodigniMatic 'TipKartKor'): the card
-- type's terms.
ALTER TABLE TipKartKor ADD COLUMN DaliKredit NCHAR(1) DEFAULT 'N';
ALTER TABLE TipKartKor ADD COLUMN Sifra_CeniKartKor INT;
ALTER TABLE TipKartKor ADD COLUMN Fix_Popust DECIMAL(9,2) DEFAULT 0;
ALTER TABLE TipKartKor ADD COLUMN DaliPersDetali NCHAR(1) DEFAULT 'N';
ALTER TABLE TipKartKor ADD COLUMN PrefixKod NVARCHAR(10) DEFAULT '';
-- A club card keeps the holder's personal details (the club screens a-vnes_kor_jalvarex, MaskKartKor1).
INSERT INTO TipKartKor (Sifra_TipKartKor, Ime_TipKartKor, DaliPersDetali) VALUES ('0009', 'Klub karticka', 'D');
CREATE VIEW Matic_TipKartKor AS SELECT t.*, t.Ime_TipKartKor AS ImeKartKor, t.Sifra_TipKartKor AS Kluc FROM TipKartKor t;
-- A card holder of the seeded buyer.
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor)
VALUES (1, '00000001', 'Ana Petrova', 'Skopje', '0101990455001', 'D', 5000, '000001', '0008');
CREATE TRIGGER Matic_TipKartKor_Brisi INSTEAD OF DELETE ON Matic_TipKartKor BEGIN DELETE FROM TipKartKor WHERE Sifra_TipKartKor = OLD.Kluc; END;
-- The holder's personal details a club card keeps (MaskKartKorJalvarex, a-vnes_kor_jalvarex):
-- Matic_KartKor shows these stored columns ahead of its empty ones of the same names.
ALTER TABLE KartKor ADD COLUMN Adresa NVARCHAR(100);
ALTER TABLE KartKor ADD COLUMN Posta NVARCHAR(10);
ALTER TABLE KartKor ADD COLUMN Telefon NVARCHAR(30);
ALTER TABLE KartKor ADD COLUMN Ime NVARCHAR(40);
ALTER TABLE KartKor ADD COLUMN Sredno_Ime NVARCHAR(40);
ALTER TABLE KartKor ADD COLUMN Prezime NVARCHAR(40);
ALTER TABLE KartKor ADD COLUMN Datum_Rag DATETIME;
ALTER TABLE KartKor ADD COLUMN EMail NVARCHAR(60);
ALTER TABLE KartKor ADD COLUMN Pol NVARCHAR(2);
ALTER TABLE KartKor ADD COLUMN Profesija NVARCHAR(40);
ALTER TABLE KartKor ADD COLUMN BracenStatus NVARCHAR(2);
ALTER TABLE KartKor ADD COLUMN Tel2 NVARCHAR(30);
ALTER TABLE KartKor ADD COLUMN TelMobil NVARCHAR(30);
ALTER TABLE KartKor ADD COLUMN ZabelKart NVARCHAR(200);
-- The card code fields' lookup (TugaSifra "KartKor": the group changes a-prom_kartkor_jalvarex).
CREATE VIEW lkp_KartKor AS SELECT Sifra_Kor AS Sifra, ImeKor AS Ime, '' AS Ime2 FROM KartKor;

-- The top list of buyers (a-toplistakup: sp_Kup_TopLista) reads the buyer of each item
-- (Stavr.Sifra_Kup, which sp_ZacuvajStavr copies from its document): unit 50 sold client 000002
-- 6 l of juice 002001 at 40 on 2025-11-20 (type 110) and had them in on 2025-11-10 (type 132),
-- so its stock stays nil; the unit, the year and the two types (no open items) keep it out of the
-- other areas' rows.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (50, 'Prodazba Jug', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (50, 110, 1, 'I', '1', '000002', 10, 1, '2025-11-20', 'N', 0), (50, 132, 1, 'V', '2', NULL, 10, 2, '2025-11-10', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT DokrID, 50, Sifra_dok, 1, 1, Datum_dok, '002001', Sifra_Kup, VlIzl, 6, 40, 40, 40, 40, 18, '001', 0, 'N'
FROM Dokr WHERE Sifra_oe = 50 AND Sifra_dok IN (110, 132) AND Broj_dok = 1;

-- Orders of a sales representative (a-nar_pat, MaskNarPat) are taken in unit 1 as type 55
-- (Konfig nar_brz_oe, nar_brz_dok); the rep is asked for (rep 71, seed/92-uslovi.sql).
UPDATE Konfig SET nar_brz_oe = 1, nar_brz_dok = 55;

-- The crossed sales (a-vkrs_pokom, a-prodart_komint, a-vkrs_poart) and the sales under the
-- purchase price (a-prod_ponabC) are tried on unit 50's June 2024: it took 8 l of juice at 50 and
-- 10 kg of sugar at 45 (type 20) on the 1st, sold buyer 000001 5 l of juice at 40, under its
-- purchase price, and 4 kg of sugar at 60 on the 10th, and buyer 000002 6 kg of sugar at 60 and
-- 3 l of juice at 75 on the 12th (type 110, prices without tax), so its stock stays nil; the unit
-- and the year keep them out of the other areas' rows. The buyers are on the items only, so the
-- documents are no open items of the buyers' cards (KomintDok), and they are in no journal.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (50, 20, 2, 'V', '2', '2024-06-01', 'N', 0), (50, 110, 2, 'I', '1', '2024-06-10', 'N', 0), (50, 110, 3, 'I', '1', '2024-06-12', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 50, d.Sifra_dok, d.Broj_dok, i.RBr, d.Datum_dok, i.Art, i.Kup, d.VlIzl, i.Kolic, i.Cena, i.Cena, i.Cena, i.Nab, i.POsn, i.PTar, 0, 'N'
FROM Dokr d JOIN (SELECT 20 AS Dok, 2 AS Br, 1 AS RBr, '002001' AS Art, 8 AS Kolic, 50 AS Cena, 50 AS Nab, 18 AS POsn, '001' AS PTar, '000002' AS Kup
                  UNION ALL SELECT 20, 2, 2, '001002', 10, 45, 45, 5, '002', '000002'
                  UNION ALL SELECT 110, 2, 1, '002001', 5, 40, 50, 18, '001', '000001'
                  UNION ALL SELECT 110, 2, 2, '001002', 4, 60, 45, 5, '002', '000001'
                  UNION ALL SELECT 110, 3, 1, '001002', 6, 60, 45, 5, '002', '000002'
                  UNION ALL SELECT 110, 3, 2, '002001', 3, 75, 50, 18, '001', '000002') i ON i.Dok = d.Sifra_dok AND i.Br = d.Broj_dok
WHERE d.Sifra_oe = 50 AND d.Datum_dok LIKE '2024-06%';

-- Posting the register's sales (a-raskn, ObrRasknKasa): the markets' sales (PRODAZBA, one row per
-- market, register, article, day and price; RKOLIC the quantity already posted), the table the
-- registers' files are loaded into (TmpProd, by BULK INSERT on the server: sp_Citaj_BulkPromet)
-- and the units' own prices (Lanvenex). The files are taken from
-- every WProm*.txt of the transfer folder (Konfig RasknKasaPovF, without the batch file
-- wrkasa.bat). Market 50 is unit 50; on 20 May 2024 its register 1 sold 3 kg of sugar at 63 and
-- register 2's 3 kg posted before were taken back. The program compares the days with
-- 'MM/dd/yyyy' literals (VoSqlDat) and the stand-in compares text, so they are kept in that form,
-- in columns of no type (a DATETIME column would send them as dates, which that text is not).
CREATE TABLE PRODAZBA (SIFRA_MARK INT, SIFRA_ART NVARCHAR(20) COLLATE NOCASE, BRKASA INT, DATUM, RDATUM,
                       CENA DECIMAL(18,4), KOLIC DECIMAL(18,4), RKOLIC DECIMAL(18,4) DEFAULT 0);
CREATE TABLE TmpProd (SIFRA_MARK INT, SIFRA_ART NVARCHAR(20) COLLATE NOCASE, BRKASA INT, DATUM, RDATUM,
                      CENA DECIMAL(18,4), KOLIC DECIMAL(18,4), RKOLIC DECIMAL(18,4) DEFAULT 0);
CREATE TABLE Lanvenex (Sifra_OE NVARCHAR(6), Sifra_Art NVARCHAR(20) COLLATE NOCASE, Cena DECIMAL(18,4), DanCena NVARCHAR(1));
UPDATE OrgEd SET Sifra_Mark = 50 WHERE Sifra_OE = 50;
UPDATE Konfig SET RasknKasaPovF = 'D';
INSERT INTO PRODAZBA VALUES (50, '001002', 1, '05/20/2024', '05/20/2024', 63, 3, 0), (50, '001002', 2, '05/20/2024', '05/20/2024', 63, 0, 3);
