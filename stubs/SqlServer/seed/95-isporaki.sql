-- Stand-in for SQL Server: seed of deliveries and collective invoices (a-zb-fakt,
-- a-uprav-ispor, a-uprav-ispor-ispor, a-uprav-narac, a-nar_pvoisp), packaging deposit (a-ambalaza,
-- a-pregledi_amb) and consignment stock (a-izv_kons). Unit 95 (Isporaka) in group IS keeps
-- delivery notes of type 140 to buyer 000095; a collective invoice of type 145 gathers them.

INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (95, 'Isporaka', 'G', 'M', 'N', 'N', 'Skopje');
-- The buyers of this part (their documents stay off buyer 000001's open items).
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena) VALUES
    ('000095', 'Market Centar', 'Ulica 95', 'Skopje', '', '4030000000095', 'D', '1'),
    ('000096', 'Market Sever', 'Ulica 96', 'Skopje', '', '4030000000096', 'D', '1');
-- The articles of this part (kept out of the other areas' stock and sales): bread 009502 and apple
-- juice 009503.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('009502', 'Leb beli 500g', 'kom', '002', '000001', 'M', 'D', 'D', 1, 45, 45, 60, 60, 60, 60),
    ('009503', 'Sok jabolko 1l', 'l', '001', '000002', 'M', 'D', 'D', 1, 50, 50, 75, 75, 75, 75);
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna, ZaedPlanCeni) VALUES ('IS', 'Isporaka', 'D', 'N');
CREATE TABLE IF NOT EXISTS SGrOrg (Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sifra_OE INT);
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('IS', 95);

-- Delivery note (140, out to a buyer) and collective invoice (145, Dali_Accru 'D', account 1200).
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok, Dali_Accru, KoeKto) VALUES
    (140, 'Ispratnica', 10, 'ISPRATNICA', 'D', 'N', '+', 'I', '1', '1', 'N', 'N', 'N', 'D', 12, 'N', ''),
    (145, 'Zbirna faktura', 10, 'ZBIRNA FAKTURA', 'N', 'N', '+', 'I', '1', '1', 'D', 'N', 'N', 'D', 12, 'D', '1200 Kupuvaci');

-- Carriers (Prevoznik, BazaPrevoznik; lookup TugaSifra "Prevoznik").
CREATE TABLE Prevoznik (
    Sifra_Prev NVARCHAR(6) PRIMARY KEY COLLATE NOCASE, ImePrev NVARCHAR(50), Adresa NVARCHAR(50), SMesto NVARCHAR(30),
    Posta NVARCHAR(10), Telefon NVARCHAR(30), Sifra_Kup NVARCHAR(10), Kto NVARCHAR(10), Sifra_Nal NVARCHAR(10),
    Sifra_OE NVARCHAR(10), Vozilo NVARCHAR(30), Registracija NVARCHAR(20), Opis NVARCHAR(100), VidVozilo NVARCHAR(10),
    Identif_Br NVARCHAR(30)
);
INSERT INTO Prevoznik (Sifra_Prev, ImePrev, SMesto, Vozilo, Registracija) VALUES
    ('000001', 'Brz prevoz', 'Skopje', 'Kamion', 'SK-100-AB'), ('000002', 'Kombi prevoz', 'Bitola', 'Kombi', 'BT-200-CD');
CREATE VIEW lkp_Prevoznik AS SELECT Sifra_Prev AS Sifra, ImePrev AS Ime, '' AS Ime2 FROM Prevoznik;
CREATE VIEW Matic_Prevoznik AS SELECT *, Sifra_Prev AS Kluc FROM Prevoznik;

-- Which collective invoice a delivery note goes into (sp_PodigniKonfAccr, ObrZbPrevForm).
CREATE TABLE KonfAccr (Sifra_OE INT, Sifra_Dok INT, Sifra_OE_Acc INT, Sifra_Dok_Acc INT);
INSERT INTO KonfAccr VALUES (95, 140, 95, 145);

-- Collective invoices (BazaDokrZb) and the delivery notes (DokrID) each gathers.
CREATE TABLE DokrZb (
    DokrZbID INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_OE INT, Sifra_Dok INT, Broj_Dok INT, Datum_Dok DATETIME, Rok_Dosp INT,
    Sifra_Kup NVARCHAR(10), Sifra_Obj INT, Sifra_Pat NVARCHAR(10), Kasa DECIMAL(9,4), Kto NVARCHAR(10), Toc200 DECIMAL(18,4),
    Danok1 DECIMAL(18,4), Danok2 DECIMAL(18,4), Identif_Br NVARCHAR(30), Opis NVARCHAR(200), KojaSmetka NVARCHAR(30),
    SpecFormaPec NVARCHAR(10), Sifra_Prev NVARCHAR(6), Datum_Ispor DATETIME, Sifra_Nal INT, Broj_Nal INT DEFAULT 0
);
CREATE TABLE DokrZbSta (Sifra_OE INT, Sifra_Dok INT, Broj_Dok INT, Rbr INT, DokrID INT);

-- Delivery notes of bread 009502 to buyer 000095 (10 loaves at 60 a number, tax B 5 % in the price), dated
-- April and May 2027, a period no other part sells in: 1 and 2
-- without a carrier (a-zb-mark-prev), 3 and 4 carried by 000002 and not yet invoiced
-- (a-zb-prev-form), 5 carried by 000002 and gathered into the stored collective invoice 95/145/1.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Prev, Datum_dok, DanDokCena, Kurs, Toc200, Danok2, Rok, Opis, Pec_Fisc)
VALUES (95, 140, 1, 'I', '1', '000095', NULL, '2027-05-10', 'D', 1, 600, 28.57, 15, 'Ispratnica 1', 0),
       (95, 140, 2, 'I', '1', '000095', NULL, '2027-05-11', 'D', 1, 1200, 57.14, 15, 'Ispratnica 2', 0),
       (95, 140, 3, 'I', '1', '000095', '000002', '2027-05-13', 'D', 1, 1800, 85.71, 15, 'Ispratnica 3', 0),
       (95, 140, 4, 'I', '1', '000095', '000002', '2027-05-14', 'D', 1, 2400, 114.29, 15, 'Ispratnica 4', 0),
       (95, 140, 5, 'I', '1', '000095', '000002', '2027-04-20', 'D', 1, 3000, 142.86, 15, 'Ispratnica 5', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, POsnPren, PTar, Uces, DanDokCena)
SELECT DokrID, 95, '140', Broj_dok, 1, Datum_dok, '009502', '000095', 'I', Broj_dok * 10, 60, 60, 60, 45, 5, 5, '002', 0, 'D'
FROM Dokr WHERE Sifra_oe = 95 AND Sifra_dok = 140;
INSERT INTO DokrZb (Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Rok_Dosp, Sifra_Kup, Kasa, Kto, Toc200, Danok1, Danok2, Sifra_Prev, Datum_Ispor)
VALUES (95, 145, 1, '2027-04-20', 15, '000095', 0, '1200', 3000, 0, 142.86, '000002', '2027-04-21');
INSERT INTO DokrZbSta (Sifra_OE, Sifra_Dok, Broj_Dok, Rbr, DokrID)
SELECT 95, 145, 1, 1, DokrID FROM Dokr WHERE Sifra_oe = 95 AND Sifra_dok = 140 AND Broj_dok = 5;
UPDATE Dokr SET DokrZbId = (SELECT DokrZbID FROM DokrZb WHERE Sifra_OE = 95 AND Sifra_Dok = 145 AND Broj_Dok = 1)
WHERE Sifra_oe = 95 AND Sifra_dok = 140 AND Broj_dok = 5;

-- Buyer 000095's order 95/55/1 of 25 loaves of bread, taken 14.5.2027 for delivery on 20.5.2027
-- (a-obrspremnar sends it for preparation, a-pnar_odloz_ispor lists it as deferred), and the invoice
-- 95/10/1 still open for delivery (a-obrzatvfri closes it).
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Dat_Isporaka, Toc200, DanDokCena, DanMagCena, Kurs)
VALUES (95, 55, 1, '000095', '2027-05-14', '2027-05-20', '2027-05-20', 1500, 'D', 'N', 1);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 1, '009502', 25, 60, 60, 5, '002', 0, 'D', 'N', 'kg' FROM Naracki WHERE Sifra_oe = 95 AND Sifra_nar = 55 AND Broj_nar = 1;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis, Pec_Fisc)
VALUES (95, 10, 1, 'I', '1', '000095', '2027-05-14', 'D', 1, 900, 'Faktura za isporaka', 0);

-- Packaging deposit (a-ambalaza, a-pregledi_amb) and consignment stock (a-izv_kons) of buyer 000096:
-- crates 009501 (a packaging article: Drugo5 2) issued on type 146 and returned on type 147;
-- apple juice 009503 sent into the buyer's consignment store on type 148 and returned on type 149
-- (TipDok 'S', the consignment store).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Drugo5) VALUES
    ('009501', 'Gajba plasticna', 'kom', '001', '000002', 'M', 'D', 'D', 1, 100, 100, 100, 100, 100, 100, 2);
-- The packaging catalogue (KatAmb, BazaAmbal): the crate under its article's code, returnable.
CREATE TABLE KatAmb (
    Sifra_Amb NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, ImeAmb NVARCHAR(50), SodrziArt DECIMAL DEFAULT 0, VoGAmb DECIMAL DEFAULT 0,
    Sifra_GAmb NVARCHAR(20), Povratna NCHAR(1), DaliPlastika NCHAR(1), Tezina_Amb DECIMAL DEFAULT 0
);
INSERT INTO KatAmb (Sifra_Amb, ImeAmb, SodrziArt, VoGAmb, Povratna, DaliPlastika, Tezina_Amb) VALUES ('009501', 'Gajba plasticna', 0, 0, 'D', 'D', 1.5);
CREATE VIEW lkp_KatAmb AS SELECT Sifra_Amb AS Sifra, ImeAmb AS Ime, '' AS Ime2 FROM KatAmb;
CREATE VIEW Matic_KatAmb AS SELECT *, Sifra_Amb AS Kluc FROM KatAmb;
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok, AmbDali) VALUES
    (146, 'Ambalaza izdadena', 10, 'AMBALAZA', 'D', 'N', '+', 'I', '1', '1', 'N', 'N', 'N', 'D', 12, 'D'),
    (147, 'Ambalaza vratena', 10, 'AMBALAZA', 'D', 'N', '+', 'V', '1', '1', 'N', 'N', 'N', 'D', 12, 'D'),
    (148, 'Vo konsignacija', 10, 'KONSIGNACIJA', 'D', 'N', '+', 'I', 'S', '1', 'N', 'N', 'N', 'D', 12, 'N'),
    (149, 'Od konsignacija', 10, 'KONSIGNACIJA', 'D', 'N', '+', 'V', 'S', '1', 'N', 'N', 'N', 'D', 12, 'N');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Pec_Fisc) VALUES
    (95, 146, 1, 'I', '1', '000096', '2027-05-05', 'D', 1, 1000, 0), (95, 147, 1, 'V', '1', '000096', '2027-05-09', 'D', 1, 400, 0),
    (95, 148, 1, 'I', '1', '000096', '2027-05-03', 'D', 1, 3750, 0), (95, 149, 1, 'V', '1', '000096', '2027-05-12', 'D', 1, 600, 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 95, d.Sifra_dok, 1, 1, d.Datum_dok, i.Art, '000096', d.VlIzl, i.Kolic, i.Cena, i.Cena, i.Cena, i.Cena, 18, '001', 0, 'D'
FROM Dokr d JOIN (SELECT 146 AS Dok, '009501' AS Art, 10 AS Kolic, 100 AS Cena UNION ALL SELECT 147, '009501', 4, 100
                  UNION ALL SELECT 148, '009503', 50, 75 UNION ALL SELECT 149, '009503', 8, 75) i ON i.Dok = d.Sifra_dok
WHERE d.Sifra_oe = 95 AND d.Broj_dok = 1;

-- Closing the delivery day (a-zatv-den-isp): unit 96 of group IS keeps a delivery note without a
-- carrier dated yesterday (without items, so that it stays out of the sales reports), which the
-- screen moves to a later day. The group and the delivery-note type are the installation's
-- (Konfig dokrzb_defgrorg, mark_prev_tipd).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (96, 'Isporaka 2', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('IS', 96);
UPDATE Konfig SET dokrzb_defgrorg = 'IS', mark_prev_tipd = '140';
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis, Pec_Fisc)
VALUES (96, 140, 1, 'I', '1', '000095', date('now', 'localtime', '-1 day'), 'D', 1, 120, 'Ispratnica na denot', 0);

-- Standing weekly orders (a-planper, BazaPlanPer): a buyer's (and its outlet's) quantities of an
-- article for each day of the week (Den1 Monday ... Den7 Sunday). Buyer 000095 takes 3 loaves of
-- bread on Mondays and Thursdays.
CREATE TABLE PlanPer (
    Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Obj INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Den1 DECIMAL DEFAULT 0, Den2 DECIMAL DEFAULT 0, Den3 DECIMAL DEFAULT 0, Den4 DECIMAL DEFAULT 0, Den5 DECIMAL DEFAULT 0,
    Den6 DECIMAL DEFAULT 0, Den7 DECIMAL DEFAULT 0, Den8 DECIMAL DEFAULT 0, Den9 DECIMAL DEFAULT 0, Den10 DECIMAL DEFAULT 0
);
INSERT INTO PlanPer (Sifra_Kup, Sifra_Obj, Sifra_Art, Den1, Den4) VALUES ('000095', NULL, '009502', 3, 3);

-- Blocking of deliveries to a buyer (Komint.MozeIsporaka: D may take deliveries, B blocked for now,
-- N blocked for good, F never blocked automatically): each change is kept in IstorijaBlokKom
-- (a-blok-komint, a-blok-kom-avt write it, a-anal_blokkom reviews it). Buyer 000096 owes 1000 on an
-- invoice of May 2027 above its debt limit of 100, so the automatic blocking blocks it (posted on
-- ledger order type 95, which no other part's reports count).
CREATE TABLE IstorijaBlokKom (
    IstID INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Datum DATETIME,
    Bese NVARCHAR(1), MozeIsporaka NVARCHAR(1), Avtomatski NCHAR(1)
);
UPDATE Komint SET Limit_Dolzi = 100 WHERE Sifra_Kup = '000096';
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Opis)
VALUES (95, 145, 2, 'Z-2', 95, 1, '2027-05-05', '1200', '1', '000096', 1000, 0, '2027-05-05', 15, 'Zbirna faktura');

-- Transport orders (a-transnal, BazaTransNal; a-pregl_transpnal): a unit's numbered order of a
-- carrier, vehicle and driver and the documents (DokrID) it carries.
CREATE TABLE TransNal (
    Sifra_OE INT, Broj_Trans INT, Vozilo NVARCHAR(30), Sifra_Vid_Voz NVARCHAR(20), Vozac NVARCHAR(50), Sifra_Prev NVARCHAR(6),
    Datum_TransNal DATETIME, Oddalecenost INT DEFAULT 0, Krajna_Dest NVARCHAR(50), Br_istov_Mesta INT DEFAULT 0,
    PRIMARY KEY (Sifra_OE, Broj_Trans)
);
CREATE TABLE TransNalStav (Sifra_OE INT, Broj_Trans INT, DokrID INT, Opis NVARCHAR(100));
-- Buyer 000095 is served by direct distribution (Komint.DirDistr; a-narac_komerc asks for those).
UPDATE Komint SET DirDistr = 'D' WHERE Sifra_Kup = '000095';
