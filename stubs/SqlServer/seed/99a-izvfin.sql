-- Stand-in seed for the finance reports' other choices (IzvFinOpcTests): unit 86 with
-- buyer 008601 (Kupuvac 86) and supplier 008602 (Dobavuvac 86), documents in euros (kurs 61.50)
-- in journal 10/86, split over divisions 86 and 87:
--   F-8600 of 1.10.2026, 123 (2 EUR), division 86: before the period the tests ask from 1.11.;
--   F-8601 of 2.11.2026, 1230 (20 EUR, 180 VAT), division 86, 615 (10 EUR) paid on 20.11.;
--   F-8602 of 10.11.2026, 615 (10 EUR), division 87, sales rep 86, unpaid;
--   the buyer's payment of 20.11.2026, 615 (10 EUR), division 86, closing half of F-8601;
--   the supplier's invoice D-8601 of 5.11.2026, 2460 (40 EUR, 360 VAT), division 86.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad) VALUES (86, 'Edinica 86', 'G', 'F', 'N', 'N', 'Strumica');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES
    ('008601', 'Kupuvac 86', 'Ulica 86', 'Strumica', '', '4030000000086', 'D'),
    ('008602', 'Dobavuvac 86', 'Ulica 87', 'Strumica', '', '4030000000087', 'D');
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (86, 'Divizija 86'), (87, 'Divizija 87');
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Dev_Dolzi, Dev_Pobaruva, Kurs, KojaVal, Datum_Dok, Rok, Danok1, Opis, Sifra_Div) VALUES
    (86, 801, 8600, 'F-8600', 10, 86, '2026-10-01', '1200', '1', '008601', 123, 0, 2, 0, 61.5, '978', '2026-10-01', 30, 0, 'Faktura 8600', '86'),
    (86, 801, 8601, 'F-8601', 10, 86, '2026-11-02', '1200', '1', '008601', 1230, 0, 20, 0, 61.5, '978', '2026-11-02', 30, 180, 'Faktura 8601', '86'),
    (86, 801, 8602, 'F-8602', 10, 86, '2026-11-10', '1200', '1', '008601', 615, 0, 10, 0, 61.5, '978', '2026-11-10', 15, 0, 'Faktura 8602', '87'),
    (86, 803, 8601, '', 10, 86, '2026-11-20', '1200', '1', '008601', 0, 615, 0, 10, 61.5, '978', '2026-11-20', 0, 0, 'Uplata po F-8601', '86'),
    (86, 802, 8601, 'D-8601', 10, 86, '2026-11-05', '2200', '2', '008602', 0, 2460, 0, 40, 61.5, '978', '2026-11-05', 15, 360, 'Faktura od Dobavuvac 86', '86');
-- F-8602 was sold by sales rep 86.
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (86, 'Patnik 86', 'D');
UPDATE ANFINDOK SET Sifra_Pat = '86' WHERE Sifra_OE = 86 AND Sifra_Dok = 801 AND Broj_Dok = 8602;
INSERT INTO Zatv (AnId1, AnId2, Iznos, Iznos_Dev)
SELECT p.AnID, f.AnID, 615, 10 FROM ANFINDOK p, ANFINDOK f
WHERE p.Sifra_OE = 86 AND p.Sifra_Dok = 803 AND p.Broj_Dok = 8601 AND f.Sifra_OE = 86 AND f.Sifra_Dok = 801 AND f.Broj_Dok = 8601;
-- Journal 10/86 of 30.11.2026 books them: the summary posting on 1200 (linked to F-8601, F-8602
-- and the payment), the income on 7686 (1845, an account with a name in the second language too)
-- and the payment on the bank account 1000 (615); the supplier's invoice D-8601 stays unbooked.
INSERT INTO Anal (Kto_Anal, ImeAnal, ImeAnal2, Kto_Sint) VALUES ('7686', 'Prihodi od uslugi 86', 'Revenue 86', '768');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (10, 86, '2026-11-30');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, OdKade, Sts_Kniz, KolkuVrski, RbrNalog, Opis, Opis2, Sifra_Div) VALUES
    (10, 86, '2026-11-30', '2026-11-30', 86, '1200', 0, 0, 'V', 'N', 3, 1, '', '', NULL),
    (10, 86, '2026-11-30', '2026-11-30', 86, '7686', 0, 1845, 'S', 'N', 0, 2, 'Prihod 86', '', '86'),
    (10, 86, '2026-11-30', '2026-11-20', 86, '1000', 615, 0, 'S', 'N', 0, 3, 'Izvod 86', '', '86');
INSERT INTO AvtVrski (GStID, AnID, RbrNalog, Dolzi, Pobaruva)
SELECT g.GStID, a.AnID, 1, a.Dolzi, a.Pobaruva FROM GStav g, ANFINDOK a
WHERE g.Sifra_Nal = 10 AND g.Broj_Nal = 86 AND g.Kto_Anal = '1200' AND a.Sifra_OE = 86 AND a.Sifra_Kup = '008601' AND a.Datum_Dok >= '2026-11-01';
-- The synthetic account of the buyers' account 1200, for its card (a-kartsint).
INSERT OR IGNORE INTO Sint (Kto_Sint, ImeSint) VALUES ('120', 'Pobaruvanja od kupuvaci');
-- Card holder 00008601 of unit 86 (client 008601), without a card type or a limit, who left a
-- deposit of 5000 on 3.11.2026 and took 2000 of it back on 25.11.2026.
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor)
VALUES (86, '00008601', 'Korisnik 86', 'Strumica', '', 'D', 0, '008601', '');
INSERT INTO KartDepoz (Broj_Depoz, Sifra_Kup, Sifra_Kor, Datum, Primen_Izn, Vraten_Izn) VALUES
    (8601, '008601', '00008601', '2026-11-03', 5000, 0),
    (8602, '008601', '00008601', '2026-11-25', 0, 2000);
-- Unit 86's own cash book, journal type 86, and its statement 86/1 of 20.11.2026: receipt 1, 615
-- (10 EUR) received from the buyer 008601.
INSERT INTO TipNal (Sifra_Nal, ImeNal, Knizi, SvojNal, MoraSubAn, NorrelorDanok, NorrelorDanokDev, Kto_Blag, Kto_Anal_Def_Blag) VALUES
    (86, 'Blagajna 86', 'D', 'D', 'D', 'N', 'N', '1020', '1200');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (86, 1, '2026-11-20');
INSERT INTO KasStav (Sifra_Nal, P_I, Broj_Dok, TipBlag, Broj_Nal, Dod_Datum, Kto_Anal, Sifra_Kup, Dolzi, Pobaruva, Dev_Dolzi, Dev_Pobar, Kurs, KojaVal, Opis, Lice, Sifra_OE)
VALUES (86, 'P', 1, '', 1, '2026-11-20', '1200', '008601', 615, 0, 10, 0, 61.5, '978', 'Uplata vo evra', 'Kupuvac 86', 86);
-- Unit group G86 (unit 86) and a travel cost of unit 86 on 12.11.2026.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('G86', 'Grupa 86', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('G86', 86);
INSERT INTO TrosPatn (Sifra_Oe, Datum_Dok, Sif_Tros, Opis, Iznos, Poc_KM, Kr_KM) VALUES (86, '2026-11-12', '1', 'Gorivo 86', 1500, '1000', '1200');
-- Document type 886, a buyer's cash receipt that a-findok prints at once (Odma_KP), and client
-- 008603 (Kupuvac 86 gotovina), who pays in cash and has no invoices.
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, KoeKto, Odma_KP) VALUES
    (886, 'Priznanica 86', 10, 'PRIZNANICA', 'N', 'N', '+', 'V', '2', '1', 'D', 'N', 'N', 'N', '1200', 1);
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES
    ('008603', 'Kupuvac 86 gotovina', 'Ulica 88', 'Strumica', '', '4030000000088', 'D');
-- User-defined financial table 86 (a-pregl_fitab, a-pregl_per_fitab): row 1 the income on 7686
-- (credit balance of the period), row 2 the bank account 1000 (debit balance of the period).
INSERT INTO FiTabela VALUES (86, 'Tabela 86', '', NULL, NULL);
INSERT INTO FiStavki VALUES (86, 1, 'Prihodi 86', NULL, NULL, 'K', '+', NULL), (86, 2, 'Banka 86', NULL, NULL, 'K', '+', NULL);
INSERT INTO FiKonta (FiID, RbrFi, Kto_Anal, Egzaktno_Kto, TekPocVk, D_P_SD_SP, Znak) VALUES
    (86, 1, '7686', 'D', 'T', 'SP', '+'), (86, 2, '1000', 'D', 'T', 'SD', '+');
