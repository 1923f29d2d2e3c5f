-- Stand-in for SQL Server, the helper procedures (Unv*.vb) behind the screens' Konfig switches
-- (Unv3OpcTests): unit 45 and its rows.
-- The unit keeps its purchase prices by FIFO (NabFifo D).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad, NabFifo)
VALUES (45, 'Edinica 45', 'G', 'M', 'N', 'N', 'Skopje', 'D');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Danocen, Aktiven) VALUES
    ('004501', 'Kupuvac 45', 'Ulica 45', 'Skopje', '4030000004501', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena) VALUES
    ('450001', 'Artikl 45', 'kom', '002', '000001', 'M', 'D', 0, 80, 100, 100, 118, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
-- Articles 450001 and 450002 share the alternative code A4501; unit 45 received 12 of 450001 (at 80,
-- 10 % off) and 7 of 450002 and sold 2 of 450002 (receipt 45/20/4501, invoice 45/10/4501).
UPDATE KatArt SET alt_sifra = 'A4501' WHERE Sifra_Art = '450001';
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena) VALUES
    ('450002', 'Artikl 45 B', 'kom', '002', '000001', 'M', 'D', 0, 80, 100, 100, 118, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
UPDATE KatArt SET alt_sifra = 'A4501' WHERE Sifra_Art = '450002';
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, DanDokCena, Pec_Fisc, Toc200) VALUES
    (45, 20, 4501, 'V', '1', '2024-01-04', 'N', 0, 0),
    (45, 10, 4501, 'I', '1', '2024-01-05', 'N', 0, 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, Uces, POsn, PTar, DanDokCena)
SELECT DokrID, 45, 20, 4501, 1, '2024-01-04', '450001', 'V', 12, 80, 80, 100, 10, 5, '002', 'N' FROM Dokr WHERE Sifra_oe = 45 AND Sifra_dok = 20 AND Broj_dok = 4501;
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, Uces, POsn, PTar, DanDokCena)
SELECT DokrID, 45, 20, 4501, 2, '2024-01-04', '450002', 'V', 7, 80, 80, 100, 0, 5, '002', 'N' FROM Dokr WHERE Sifra_oe = 45 AND Sifra_dok = 20 AND Broj_dok = 4501;
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, Uces, POsn, PTar, DanDokCena)
SELECT DokrID, 45, 10, 4501, 1, '2024-01-05', '450002', 'I', 2, 100, 100, 100, 0, 5, '002', 'N' FROM Dokr WHERE Sifra_oe = 45 AND Sifra_dok = 10 AND Broj_dok = 4501;
-- Unit group GR45 of unit 45 (Konfig def_grupa_org: the stock of the group on the article card).
CREATE TABLE IF NOT EXISTS SGrOrg (Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sifra_OE INT);
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GR45', 'Grupa 45', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR45', 45);
-- Article 450003 came into unit 45 twice: 12 at a purchase price of 72, then 10 at 90 (receipts
-- 45/20/4502, 45/20/4503): a sale of 15 costs 12 x 72 + 3 x 90 by FIFO, 75.6 a piece.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena) VALUES
    ('450003', 'Artikl 45 C', 'kom', '002', '000001', 'M', 'D', 0, 90, 100, 100, 118, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, DanDokCena, Pec_Fisc, Toc200) VALUES
    (45, 20, 4502, 'V', '1', '2024-01-04', 'N', 0, 0),
    (45, 20, 4503, 'V', '1', '2024-02-01', 'N', 0, 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, Uces, POsn, PTar, DanDokCena)
SELECT DokrID, 45, 20, 4502, 1, '2024-01-04', '450003', 'V', 12, 72, 72, 100, 72, 0, 5, '002', 'N' FROM Dokr WHERE Sifra_oe = 45 AND Sifra_dok = 20 AND Broj_dok = 4502;
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, Uces, POsn, PTar, DanDokCena)
SELECT DokrID, 45, 20, 4503, 1, '2024-02-01', '450003', 'V', 10, 90, 90, 100, 90, 0, 5, '002', 'N' FROM Dokr WHERE Sifra_oe = 45 AND Sifra_dok = 20 AND Broj_dok = 4503;
-- Article 450004 is ordered in sixes (MultiFaktorNar); 450005 could be ordered only in 2024
-- (Datum_Art_MozeNar_Poc .. _Kr).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena, MultiFaktorNar, Datum_Art_MozeNar_Poc, Datum_Art_MozeNar_Kr) VALUES
    ('450004', 'Artikl 45 D', 'kom', '002', '000001', 'M', 'D', 0, 80, 100, 100, 118, '2024-01-01 00:00:00', '2024-01-01 00:00:00', 6, NULL, NULL),
    ('450005', 'Artikl 45 E', 'kom', '002', '000001', 'M', 'D', 0, 80, 100, 100, 118, '2024-01-01 00:00:00', '2024-01-01 00:00:00', 0, '2024-01-01 00:00:00', '2024-12-31 00:00:00');
-- Client 004501 bought 4 of 450004 three days ago and 7 ten days ago (invoices 45/10/4503, 4504).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc, Toc200) VALUES
    (45, 10, 4503, 'I', '1', '004501', date('now', '-3 days'), 'N', 0, 0),
    (45, 10, 4504, 'I', '1', '004501', date('now', '-10 days'), 'N', 0, 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, Uces, POsn, PTar, DanDokCena)
SELECT DokrID, 45, 10, Broj_dok, 1, Datum_dok, '450004', '004501', 'I', CASE Broj_dok WHEN 4503 THEN 4 ELSE 7 END, 100, 100, 100, 0, 5, '002', 'N'
FROM Dokr WHERE Sifra_oe = 45 AND Sifra_dok = 10 AND Broj_dok IN (4503, 4504);
-- Order 45/10/4501 (a-profak) of client 004501 holds 450001; the warehouse scanned 450001 and 450002
-- for it (MagStavr.NarID, the table of seed/70-uredi.sql).
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Uces, Rok)
VALUES (45, 10, 4501, '004501', '2026-12-10', '2026-12-20', 'N', 100, 'N', 'N', 1, 0, 0);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 1, '450001', 1, 100, 100, 5, '002', 0, 'N', 'N', 'kom' FROM Naracki WHERE Sifra_oe = 45 AND Sifra_nar = 10 AND Broj_nar = 4501;
INSERT INTO MagStavr (Sifra_Oe, VlIzl, Sifra_Art, Kolic, NarID)
SELECT 45, 'I', a.Sifra_Art, 1, n.NarID FROM Naracki n, KatArt a WHERE n.Sifra_oe = 45 AND n.Sifra_nar = 10 AND n.Broj_nar = 4501 AND a.Sifra_Art IN ('450001', '450002');
