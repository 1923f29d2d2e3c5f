-- Unit 93 and its articles (bazalz): 930001 bread, planned by day and shift in a-planproizdn.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (93, 'Pekara 93', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('930001', 'Leb 93', 'kom', '002', '000001', 'M', 'D', 'D', 1, 20, 30, 30, 30, 30, 30);
-- Flour 930002, which unit 93's records of processing (a-zprerab) turn into bread 930001.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('930002', 'Brasno 93', 'kg', '002', '000001', 'M', 'D', 'D', 1, 25, 25, 25, 25, 25, 25);
-- Unit 93's stock: receipt 93/20/1 of 2.5.2027, 40 bread 930001. Its group of units G93 holds its
-- planned prices (CeniPlanski): 30 from 1.1.2027, 33 from 1.6.2027 (a-vnes_razlprod, Prevzemi).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200)
VALUES (93, 20, 1, 'V', '1', '000001', '2027-05-02', 'D', 1, 1200);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, POsn, PTar, DanDokCena)
SELECT DokrID, 93, '20', 1, 1, '2027-05-02', '930001', '000001', 'V', 40, 30, 30, 30, 5, '002', 'D'
FROM Dokr WHERE Sifra_oe = 93 AND Sifra_dok = 20 AND Broj_dok = 1;
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna, ZaedPlanCeni) VALUES ('G93', 'Pekari', 'D', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('G93', 93);
INSERT INTO CeniPlanski VALUES ('G93', '2027-01-01 00:00:00', '930001', 30, 'D'), ('G93', '2027-06-01 00:00:00', '930001', 33, 'D');
