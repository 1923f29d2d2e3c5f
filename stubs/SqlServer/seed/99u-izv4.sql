-- Rows only the report screens' tests need (IzvMater4OpcTests): unit 3, March 2030,
-- which no other part uses; client 000301, articles 30000x, documents numbered 300xx.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (3, 'Magacin 3', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Aktiven, Limit_Dolzi) VALUES ('000301', 'Kupuvac 3', 'Ulica 3', 'Skopje', 'D', 5000);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Nabavna, Cena) VALUES
    ('300001', 'Artikl 3', 'kom', '001', '000001', 'M', 'D', 40, 100),
    ('300002', 'Artikl 3 B', 'kom', '001', '000001', 'M', 'D', 20, 50);
-- Receipt 3/20/30001 of 2030-03-02: 30 × 300001 at 40, 10 × 300002 at 20.
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok) VALUES (30001, 3, 20, 30001, 'V', '2', '2030-03-02');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (30001, 3, '20', 30001, 1, '2030-03-02', '300001', 'V', 30, 40, 40, 40, '001', 18),
    (30001, 3, '20', 30001, 2, '2030-03-02', '300002', 'V', 10, 20, 20, 20, '001', 18);
-- Invoice 3/10/30002 of 2030-03-05 to 000301: 5 × 300001 at 100.
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok) VALUES (30002, 3, 10, 30002, 'I', '1', '000301', '2030-03-05');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (30002, 3, '10', 30002, 1, '2030-03-05', '300001', 'I', 5, 100, 100, 40, '001', 18);
-- a-cenovnik "Po stilovi" (Konfig DaliStil D): 300001 is of style 00301 (the test adds the style:
-- SifrarniciTests lists every style), 300002 of none.
UPDATE KatArt SET Alt_Ime2 = '00301' WHERE Sifra_Art = '300001';
-- a-matdok's item card with Konfig CijaFakt JLK (from 2003 to today): 300003 received in unit 3 on
-- 10 June 2025 (3/20/30003: 12 at 15), 4 sold to 000301 on 15 June 2025 (3/10/30004).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Nabavna, Cena) VALUES
    ('300003', 'Artikl 3 C', 'kom', '001', '000001', 'M', 'D', 15, 30);
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok) VALUES (30003, 3, 20, 30003, 'V', '2', '2025-06-10');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (30003, 3, '20', 30003, 1, '2025-06-10', '300003', 'V', 12, 15, 15, 15, '001', 18);
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok) VALUES (30004, 3, 10, 30004, 'I', '1', '000301', '2025-06-15');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (30004, 3, '10', 30004, 1, '2025-06-15', '300003', 'I', 4, 30, 30, 15, '001', 18);
