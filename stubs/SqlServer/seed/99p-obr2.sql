-- Stand-in for SQL Server: seed of the processing and printing screens
-- (Obr2OpcTests) in unit 51 (seed/98m-stt.sql's Magacin 51), from May 2028 on, with its own clients
-- 0051xx and articles 51xxxx.

INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, Ziro, Banka) VALUES
    ('005101', 'Platec Obr2', 'Ul. 51', 'Skopje', '', 'D', 'D', '1', '300-0000051001-01', 'Komercijalna banka'),
    ('005102', 'Primac Edno', 'Ul. 52', 'Bitola', '', 'D', 'D', '1', '210-0000051002-02', 'Tutunska banka'),
    ('005103', 'Primac Dve', 'Ul. 53', 'Ohrid', '', 'D', 'D', '1', '200-0000051003-03', 'Stopanska banka');

-- a-virman's bank exports (Konfig ExpVirZaBanka, sp_ExpVirKom/Tut/Sto) use payment orders of 005101 and
-- 005102; Obr2OpcTests enters them itself, as Virmani's first saved order is VirID 1 in FinansiiTests.

-- Articles of unit 51 and its documents of May 2028: receipt 51/20/1 of 2.5. (10 boxes of 510001 at
-- 100), invoices 51/10/1 of 4.5. and 51/10/2 of 20.5. (3 and 2 boxes at 150): a-trg_kniga_disk's book
-- of unit 51 opened on 1.5.2028 numbers them 1, 2, 3 (sp_ZapisiBroeviNaDok).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('510001', 'Kutija Obr2', 'kom', '002', '000001', 'M', 'D', 'D', 1, 100, 100, 150, 150, 150, 150),
    ('510002', 'Kesa Obr2', 'kom', '002', '000001', 'M', 'D', 'D', 1, 10, 10, 15, 15, 15, 15);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis) VALUES
    (51, 20, 1, 'V', '2', '005101', '2028-05-02', 'N', 1, 1000, 'Priem Obr2'),
    (51, 10, 1, 'I', '1', '005102', '2028-05-04', 'N', 1, 450, 'Faktura Obr2'),
    (51, 10, 2, 'I', '1', '005103', '2028-05-20', 'N', 1, 300, 'Faktura Obr2');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 51, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, '510001', d.Sifra_Kup, d.VlIzl, s.Kolic, s.Cena, s.Cena, s.Cena, 100, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 20 AS Sd, 1 AS Bd, 10 AS Kolic, 100 AS Cena UNION ALL SELECT 10, 1, 3, 150 UNION ALL SELECT 10, 2, 2, 150) s
  ON d.Sifra_dok = s.Sd AND d.Broj_dok = s.Bd
WHERE d.Sifra_oe = 51 AND d.Datum_dok >= '2028-05-01';

-- The receipt 51/20/1 also brought 20 bags 510002; that day the unit's price of the box rose (120 to 150)
-- and of the bag fell (20 to 15): a-pec_lab_prdok2 with "raised prices" prints the box's label only
-- (sp_PecEtik_RazlCeni).
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 51, 20, 1, 2, d.Datum_dok, '510002', '005101', 'V', 20, 10, 10, 15, 10, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 51 AND d.Sifra_dok = 20 AND d.Broj_dok = 1;
INSERT INTO RazlCeni (Sifra_OE, Sifra_Razl, Broj_Razl, Broj_TrgKniga, Datum_Razl, Sifra_Art, Kolic, PocetnaCena, KrajnaCena) VALUES
    (51, '902', 5101, 0, '2028-05-02', '510001', 10, 120, 150),
    (51, '902', 5101, 0, '2028-05-02', '510002', 20, 20, 15);

-- Sites (Konfig imeovojobj, a one-letter code): unit 51's invoices (type 10) are kept at site B, its
-- receipts (type 20) at the head office C; a-matdok on site B opens the one and refuses the other
-- (sp_NajdiKonfNasObjDok).
INSERT INTO KonfNasObjDok (Tabela, Sifra_oe, Sifra_dok, Sifra_prim, Izvor, Azur_Izvor, Azur_Drug, Sinhr_Bris, PrenosVoObj, Vleci, Turni, Vo_Sifra_Dok) VALUES
    ('DOKR', 51, 10, 0, 'B', 'D', 'N', 'N', 'C', 'N', 'D', 10),
    ('DOKR', 51, 20, 0, 'C', 'D', 'N', 'N', 'B', 'N', 'D', 20);

-- a-naracka_scan by order date (sp_Naracki_ZaDatum): unit 51's orders 55/5101 and 55/5103 of 6.5.2028
-- (2 and 4 boxes) and 55/5102 of 7.5.2028 (1 bag).
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Stat_Nar) VALUES
    (51, 55, 5101, '005102', '2028-05-06 00:00:00', 'N'),
    (51, 55, 5102, '005103', '2028-05-07 00:00:00', 'N'),
    (51, 55, 5103, '005103', '2028-05-06 00:00:00', 'N');
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, ImeMat, EdMera)
SELECT n.NarID, 1, s.Art, s.Kolic, s.Cena, s.Cena, 5, '002', 0, k.ImeArt, k.EdMera
FROM Naracki n JOIN (SELECT 5101 AS Br, '510001' AS Art, 2 AS Kolic, 150 AS Cena UNION ALL SELECT 5102, '510002', 1, 15
    UNION ALL SELECT 5103, '510001', 4, 150) s ON s.Br = n.Broj_nar
JOIN KatArt k ON k.Sifra_Art = s.Art
WHERE n.Sifra_oe = 51 AND n.Sifra_nar = 55;

-- The scanner's orders of unit 51 (type 951) for a-matdok's take-over with Konfig scan_dokbr 'D'
-- (sp_List_Naracki): 5104 of 8.5.2028 to 005102 is still open, 5105 is realised.
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Identif_Br, Realiziran) VALUES
    (51, 951, 5104, '005102', '2028-05-08 00:00:00', 'Skener 5104', 'N'),
    (51, 951, 5105, '005103', '2028-05-09 00:00:00', 'Skener 5105', 'D');
