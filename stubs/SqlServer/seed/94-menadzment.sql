-- Stand-in seed for the foreign-currency documents (a-devkalk: BazaDevKalk) and the management
-- reports: the currency calculation's header (DevKalk, keyed by unit, type, number)
-- and its items in the currency with the costs spread on them (DevStavk). The calculation's
-- material document is the ordinary Dokr/Stavr one the screen stores beside it (SP_ZacuvajDokr).
CREATE TABLE DevKalk (
    DevKalkID INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_oe INT, Sifra_Dok INT, Broj_kalk INT, Storno, Datum_dok DATETIME,
    ECD, Opis, KojaVal, Kurs DECIMAL DEFAULT 0, Sifra_nal INT, Broj_nal INT, Broj_dok INT, TrosVoMatFak,
    NeFaktTros DECIMAL DEFAULT 0, NeFaktDanok1 DECIMAL DEFAULT 0, NeFaktDanok2 DECIMAL DEFAULT 0,
    Danok1Opc DECIMAL DEFAULT 0, Danok2Opc DECIMAL DEFAULT 0, Prelevman DECIMAL DEFAULT 0, Prevoz DECIMAL DEFAULT 0,
    Osiguruv DECIMAL DEFAULT 0, Spedicija DECIMAL DEFAULT 0, BProvizija DECIMAL DEFAULT 0, Carina DECIMAL DEFAULT 0,
    Drugo DECIMAL DEFAULT 0, PrevozPoTez, Kalo DECIMAL DEFAULT 0, Kasa DECIMAL DEFAULT 0, Akciza DECIMAL DEFAULT 0
);
CREATE TABLE DevStavk (
    Sifra_oe INT, Sifra_Dok INT, Broj_kalk INT, RBr INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Kolic DECIMAL, DevCena DECIMAL, Uces DECIMAL, CenaIznos, PTar, POsn DECIMAL, CarBroj, CarProc DECIMAL,
    Prelevman DECIMAL, TrPredCar DECIMAL, TrPoCar DECIMAL, ProdCena DECIMAL, DanProdCena, NabCena DECIMAL,
    EdPlatDan DECIMAL, EdTrosok DECIMAL, KaloProc DECIMAL, EdPrelevman DECIMAL, EdSpedicija DECIMAL,
    EdBankProviz DECIMAL, EdKalo DECIMAL, DrugiTros DECIMAL, Carina DECIMAL, KontrSer, FaktKolic DECIMAL,
    Alt_Kolic DECIMAL, SpecCena DECIMAL
);
-- Document type 132, the currency calculation (an incoming material document in a currency).
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok)
SELECT 132, 'Dev.kalkulacija', 10, 'DEVIZNA KALKULACIJA', 'D', 'D', '+', 'V', '1', '2', 'N', 'N', 'N', 'D', 12
WHERE NOT EXISTS (SELECT 1 FROM TipDok WHERE Sifra_dok = 132);
-- The currencies (KrsLista, a-valuti's BazaValuti: code, short name, bank code, country, factor)
-- with their lookup and record views, and the exchange list (KrsVaznost: the rates that hold
-- from a date; sp_DajKursZaDatum gives the middle rate a document's date falls under).
CREATE TABLE KrsLista (SImeVal INT PRIMARY KEY, ImeVal, BankKod, Zemja, Faktor INT DEFAULT 1);
INSERT INTO KrsLista VALUES (978, 'EUR', 'EUR', 'EU', 1), (840, 'USD', 'USD', 'US', 1);
CREATE VIEW lkp_KrsLista AS SELECT SImeVal AS Sifra, ImeVal AS Ime, '' AS Ime2 FROM KrsLista;
CREATE VIEW Matic_KrsLista AS SELECT k.*, k.SImeVal AS Kluc FROM KrsLista k;
CREATE TABLE KrsVaznost (Datum DATETIME, SImeVal INT, KursKupoven DECIMAL, KursProdazen DECIMAL, KursSreden DECIMAL, KursPazaren DECIMAL);
INSERT INTO KrsVaznost VALUES ('2026-10-01', 978, 61.3, 61.7, 61.5, 61.5), ('2026-10-01', 840, 56.8, 57.2, 57.0, 57.0);
-- The base currency of the cash books' records (Konfig sif_osn_val, by default 001, the denar) at 1.
INSERT INTO KrsVaznost VALUES ('2026-01-01', 1, 1, 1, 1, 1);
-- The foreign-currency invoice (a-devfri: BazaDevFra): its header (DevFra, keyed by unit, type,
-- number and by DevFraID) and items in the currency (DevFraStavk); its material document is the
-- ordinary outgoing Dokr/Stavr one the screen stores beside it.
CREATE TABLE DevFra (
    DevFraID INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_oe INT, Sifra_dok INT, Broj_DevF INT, Storno, Identif_Br, Datum_dok DATETIME,
    ECD, Opis, KojaVal, Kurs DECIMAL DEFAULT 0, Sifra_Kup NVARCHAR(20) COLLATE NOCASE, Kto, Sifra_nal INT, Broj_nal INT, Broj_Dok INT,
    Swift, Ispratnica, Banka, Vozilo, KojaSmetka, TekstPosle, Koleti, Bruto DECIMAL, Neto DECIMAL, Rok_Dosp, DevIznos DECIMAL,
    Paleti, TekstPred, Usluzna, DenLogo, Paritet, Izn_Prevoz DECIMAL, Sifra_Pat, Sifra_OeNar, Sifra_Nar, Broj_Nar, Sifra_Obj INT
);
CREATE TABLE DevFraStavk (
    DevFraID INT, RBr INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Kolic DECIMAL, DevCena DECIMAL,
    Uces DECIMAL, UcesOsn DECIMAL, UcesDod DECIMAL, UcesKol DECIMAL, CenaIznos, PTar, POsn DECIMAL, DenCena DECIMAL, ImeMat,
    KontrSer, MagCena DECIMAL, Paleti, Alt_Kolic DECIMAL, Dobav, DaliVoIzjava, EdmSto
);
-- Document type 110, the foreign-currency invoice: a buyer's outgoing material document in a
-- currency (MaskDevFra takes only types with Dev 'D', Sifra_Za '1', TipDok '1', Vl_Izl 'I'), on the
-- foreign buyers' account 1210.
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok, KoeKto)
SELECT 110, 'Dev.faktura', 10, 'INVOICE', 'D', 'D', '+', 'I', '1', '1', 'N', 'N', 'N', 'N', 12, '1210'
WHERE NOT EXISTS (SELECT 1 FROM TipDok WHERE Sifra_dok = 110);
-- The foreign-currency order (a-devnar: BazaDevNar): its header (DevNar, keyed by unit, order
-- type, number and by DevNarId) and items in the currency (DevNarStavk).
CREATE TABLE DevNar (
    DevNarId INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_oe INT, Sifra_Nar INT, Broj_DevN INT, Storno, Identif_Br, Datum_Nar DATETIME,
    ECD, Opis, KojaVal, Kurs DECIMAL DEFAULT 0, Sifra_Kup NVARCHAR(20) COLLATE NOCASE, Kto, Sifra_nal INT, Broj_nal INT, Broj_Nar INT,
    Swift, Ispratnica, Banka, Vozilo, KojaSmetka, TekstPosle, Koleti, Bruto DECIMAL, Neto DECIMAL, Rok_Dosp, DevIznos DECIMAL,
    Paleti, TekstPred, Usluzna, Sifra_Pat, Paritet, Izn_Prevoz DECIMAL, Usl_Plakanje
);
CREATE TABLE DevNarStavk (
    DevNarId INT, RBr INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Kolic DECIMAL, DevCena DECIMAL,
    Uces DECIMAL, UcesOsn DECIMAL, UcesDod DECIMAL, UcesKol DECIMAL, CenaIznos, PTar, POsn DECIMAL, DenCena DECIMAL, ImeMat, KolicOdZal DECIMAL
);
-- Order type 60, a buyer's order in a currency (MaskDevNar takes only types with DaliDev 'D').
INSERT INTO TipNarac (Sifra_Nar, ImeNar, Naslov, Plus_Minus, VlIzl, DaliVredn, DaliKolic, DaliDev, Dozv_Neg)
SELECT 60, 'Devizna naracka', 'ORDER', '+', 'I', 'D', 'D', 'D', 'D' WHERE NOT EXISTS (SELECT 1 FROM TipNarac WHERE Sifra_Nar = 60);
-- Management reports (a-manag_rep): unit 94 sold on 2025-09-15 through salesman 71 (seed/92-uslovi.sql)
-- to client 000002 10 l of 002001 at 50 (type 110, no tax in the price),
-- received on 2025-09-01 from it (type 132) so the unit's stock stays nil; the unit,
-- the year and the two types, which make no open items, keep it out of the other areas' rows.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (94, 'Menadzment', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (94, 110, 1, 'I', '1', '000002', 71, 10, 1, '2025-09-15', 'N', 0), (94, 132, 1, 'V', '2', '000002', NULL, 10, 2, '2025-09-01', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 94, d.Sifra_dok, 1, i.RBr, d.Datum_dok, i.Art, d.VlIzl, i.Kolic, i.Cena, i.Cena, i.Cena, i.Cena, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS RBr, '002001' AS Art, 10 AS Kolic, 50 AS Cena) i
WHERE d.Sifra_oe = 94 AND d.Sifra_dok IN (110, 132) AND d.Broj_dok = 1;
-- A foreign-currency invoice of unit 94 to print (a-pec_dev_fra): type 110 number 1 of 2025-09-15 to
-- buyer 000002 in EUR through salesman 71, due in 30 days: 10 of 002001 at 0.80 EUR and 4 of
-- 002001 at 1.50 EUR less 10 %.
INSERT INTO DevFra (Sifra_oe, Sifra_dok, Broj_DevF, Datum_dok, Opis, KojaVal, Kurs, Sifra_Kup, Kto, Rok_Dosp, DevIznos, Sifra_Pat)
VALUES (94, 110, 1, '2025-09-15', 'izvoz', '978', 61.5, '000002', '1210', 30, 13.4, 71);
INSERT INTO DevFraStavk (DevFraID, Sifra_Art, Kolic, DevCena, Uces)
SELECT DevFraID, '002001', 10, 0.8, 0 FROM DevFra WHERE Sifra_oe = 94 AND Broj_DevF = 1
UNION ALL SELECT DevFraID, '002001', 4, 1.5, 10 FROM DevFra WHERE Sifra_oe = 94 AND Broj_DevF = 1;
-- A foreign-currency order of unit 94 to print as a pro-forma (a-pec_devprofakt): type 60 number 1
-- of 2025-09-10 from buyer 000002 in EUR, 5 of 002001 at 2.00 EUR.
INSERT INTO DevNar (Sifra_oe, Sifra_Nar, Broj_DevN, Datum_Nar, Opis, KojaVal, Kurs, Sifra_Kup, Rok_Dosp, DevIznos, Sifra_Pat)
VALUES (94, 60, 1, '2025-09-10', 'ponuda', '978', 61.5, '000002', 15, 10, 71);
INSERT INTO DevNarStavk (DevNarId, Sifra_Art, Kolic, DevCena, Uces)
SELECT DevNarId, '002001', 5, 2, 0 FROM DevNar WHERE Sifra_oe = 94 AND Broj_DevN = 1;
-- The currency calculation of unit 94's receipt above, to print (a-pr_dev_kalk): type 132 number 1,
-- 10 of 002001 at 0.80 EUR at 61.5.
INSERT INTO DevKalk (Sifra_oe, Sifra_Dok, Broj_kalk, Datum_dok, Opis, KojaVal, Kurs, Sifra_nal, Broj_nal, Broj_dok)
VALUES (94, 132, 1, '2025-09-01', 'uvoz', '978', 61.5, 10, 2, 1);
INSERT INTO DevStavk (Sifra_oe, Sifra_Dok, Broj_kalk, Sifra_Art, Kolic, DevCena, Uces, POsn, NabCena, FaktKolic)
VALUES (94, 132, 1, '002001', 10, 0.8, 0, 5, 49.2, 10);
