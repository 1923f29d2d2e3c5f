-- Customer cards, loans and interest. Own codes only: card holder 00004201,
-- loan 1/42.

-- A holder of a loan card (KartKor, 50-prodazba.sql), of client 000001.
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor)
VALUES (1, '00004201', 'Marija Kreditna', 'Bitola', '0202985455002', 'D', 9000, '000001', '0008');

-- Loan 1/42 (Kredit, 93-servis.sql): 2700 principal and 300 interest in three instalments of 1000
-- from 1.11.2026; the first instalment is paid by payment 4 (its link in KreditVrskaZatv).
INSERT INTO Kredit (Sifra_oe, Broj_kredit, Sifra_Kor, Datum_Kredit, DatumPoc_Kredit, Broj_rati, VkupenProcQualerex,
    Nacin_presm, VkupnaGlavnica, VkupnaKamata, PlatenoVednas, Kurs, OpisKredit, Status_kredit, ProcQualerex)
VALUES (1, 42, '00004201', '2026-11-01', '2026-12-01', 3, 11.11, 1, 2700, 300, 0, 1, 'Frizider', 1, 3.7);
INSERT INTO KreditTransakc (Sifra_oe, Broj_kredit, Rbr_KreditTrans, Dolzi, Pobaruva, Kurs, Datum_Dosp, Plateno_Dolzi, Plateno_Pobaruva)
VALUES (1, 42, 1, 1000, 0, 1, '2026-12-01', 1000, 0), (1, 42, 2, 1000, 0, 1, '2027-01-01', 0, 0),
       (1, 42, 3, 1000, 0, 1, '2027-02-01', 0, 0), (1, 42, 4, 0, 1000, 1, '2026-12-01', 0, 1000);
-- Which instalment a payment closes (BazaTenok.ZacuvajKreditVrskaZatv: side 1 the payment, side 2
-- the instalment).
CREATE TABLE KreditVrskaZatv (
    Sifra_Oe_1 INT, Broj_Kredit_1 INT, Rbr_KreditTrans_1 INT, Sifra_Oe_2 INT, Broj_Kredit_2 INT,
    Rbr_KreditTrans_2 INT, Iznos DECIMAL(18,2), Datum_Zatv DATETIME
);
INSERT INTO KreditVrskaZatv VALUES (1, 42, 4, 1, 42, 1, 1000, '2026-12-01');

-- Reminders sent for a loan (a-opomenakredit, MaskKreditOpomena / BazaKreditOpomena), numbered per
-- loan; reminder type 42 of the code table (KreditTipOpomena, 93-servis.sql).
INSERT INTO KreditTipOpomena VALUES (42, 'Pismena opomena');
CREATE TABLE KreditOpomena (
    Sifra_oe INT, Broj_kredit INT, Broj_Opomena INT, Datum_Opomena DATETIME, Tip_Opomena INT,
    Kratok_Opis_Opomena NVARCHAR(50), OpisOpomena NVARCHAR(500), PRIMARY KEY (Sifra_oe, Broj_kredit, Broj_Opomena)
);

-- Loans 1/43 (a payment is typed on it) and 1/44 (closed) of holder 00004202, one instalment each.
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor)
VALUES (1, '00004202', 'Petar Kreditni', 'Ohrid', '0303980455003', 'D', 9000, '000001', '0008');
INSERT INTO Kredit (Sifra_oe, Broj_kredit, Sifra_Kor, Datum_Kredit, DatumPoc_Kredit, Broj_rati, VkupenProcQualerex,
    Nacin_presm, VkupnaGlavnica, VkupnaKamata, PlatenoVednas, Kurs, OpisKredit, Status_kredit, ProcQualerex)
VALUES (1, 43, '00004202', '2026-11-01', '2026-12-01', 1, 0, 1, 500, 0, 0, 1, 'Televizor', 1, 0),
       (1, 44, '00004202', '2026-11-01', '2026-12-01', 1, 0, 1, 800, 0, 0, 1, 'Sporet', 1, 0);
INSERT INTO KreditTransakc (Sifra_oe, Broj_kredit, Rbr_KreditTrans, Dolzi, Pobaruva, Kurs, Datum_Dosp, Plateno_Dolzi, Plateno_Pobaruva)
VALUES (1, 43, 1, 500, 0, 1, '2026-12-01', 0, 0), (1, 44, 1, 800, 0, 1, '2026-12-01', 0, 0);

-- Interest lists (a-klistad, MaskKLista / BazaKLista; KListaD is in wtrg.sql with its number): the
-- client, date and description of a list, and its invoices with their payment dates (KLista).
ALTER TABLE KListaD ADD COLUMN Sifra_Kup NVARCHAR(10);
ALTER TABLE KListaD ADD COLUMN Opis NVARCHAR(100);
ALTER TABLE KListaD ADD COLUMN Datum_Kli DATETIME;
CREATE TABLE KLista (
    Broj INT, Identif_Br NVARCHAR(25), Datum_Fakt DATETIME, Rok_Dosp INT, Datum_Qualerex DATETIME,
    Iznos DECIMAL(18,2), Ekster NVARCHAR(10), AnID1 INT, AnID2 INT
);
-- Interest list 4201 of client 000001 (a-pecklisti, a-anal_kamlisti): invoice F-4211 of 10000 due on
-- 1.12.2026 (30 days from 1.11.) paid 16.12.2026, and F-4212 of 2500 due 15.11. paid 20.12.
INSERT INTO KListaD (Broj, Sifra_Kup, Opis, Datum_Kli) VALUES (4201, '000001', 'Kamata dekemvri', '2026-12-31');
INSERT INTO KLista VALUES (4201, 'F-4211', '2026-11-01', 30, '2026-12-16', 10000, '', NULL, NULL),
    (4201, 'F-4212', '2026-11-05', 10, '2026-12-20', 2500, '', NULL, NULL);

-- Interest rates of an interest list's own (a-kstapki1, MaskKStapki1 / BazaKStapki1): per list
-- number, the yearly rates valid from a date.
CREATE TABLE KStapki1 (BrQualerexLista INT, Datum_Od DATE, God_Real_St DECIMAL(9,4));

-- Card holders' account entries (a-kartprom: F, charged on the account, Dolzi) and payments
-- (a-kartupl: U, Pobaruva), by unit, mark, holder, way of payment, date and number (MaskKartProm /
-- BazaKartProm). Holder 00004202's account 4201 of 700 (a-kartupl_kom moves it to another client).
CREATE TABLE KartProm (
    Sifra_Mark INT, Sifra_Oe INT, Sifra_Kor NVARCHAR(20), Sifra_Nac INT, Datum_Ska DATETIME, Broj_Ska INT,
    Dolzi DECIMAL(18,2) DEFAULT 0, Pobaruva DECIMAL(18,2) DEFAULT 0, FraUpl NCHAR(1), Sifra_Kup NVARCHAR(10)
);
INSERT INTO KartProm VALUES (1, 1, '00004202', 1, '2026-12-05', 4201, 700, 0, 'F', '000001');
-- Holder 00004203 of client 000003: account 4203 of 900 (1.12.2026) and payment 4203 of 200
-- (8.12.2026); a-promkomintska_grupno moves the account to another client.
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor)
VALUES (1, '00004203', 'Elena Karticna', 'Stip', '0404975455004', 'D', 9000, '000003', '0008');
INSERT INTO KartProm VALUES (1, 1, '00004203', 1, '2026-12-01', 4203, 900, 0, 'F', '000003'),
    (1, 1, '00004203', 99, '2026-12-08', 4203, 0, 200, 'U', '000003');
-- Holder 00004201's account 4205 of 1200 (3.12.2026), which a-vnes_fakt_za_kom invoices to 000001.
INSERT INTO KartProm VALUES (1, 1, '00004201', 1, '2026-12-03', 4205, 1200, 0, 'F', '000001');
-- Rates kept under number 4299 (a-klpokart reckons with them when the screen names it): 12 % from 1.1.2026.
INSERT INTO KStapki1 VALUES (4299, '2026-01-01', 12);
