-- Stand-in for SQL Server, seed part: the register's files, the scanner's order prints and its
-- count sheets (issues 19 and 20), in unit 62 of their own, with days of 2027.

-- Market 62 is unit 62 (a-raskn posts a register's file of market 62 into its documents 100/101).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad, Sifra_Mark)
VALUES (62, 'Kasa Sever', 'M', 'M', 'N', 'N', 'Skopje', 62);

-- a-naracka_scan: buyer 000001's order 62/55/1 of 12.3.2027 (flour 4 kg at 55 from location A-01,
-- juice 2 l at 75), and unit 62's receipt 20/1 of 1.3.2027 (flour 10 kg), its stock for the
-- picking list.
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs)
VALUES (62, 55, 1, '000001', '2027-03-12', '2027-03-15', 'N', 370, 'D', 'D', 1);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera, Lokacija)
SELECT NarID, 1, '001001', 4, 55, 55, 5, '002', 0, 'D', 'D', 'kg', 'A-01' FROM Naracki WHERE Sifra_oe = 62 AND Sifra_nar = 55 AND Broj_nar = 1
UNION ALL SELECT NarID, 2, '002001', 2, 75, 75, 18, '001', 0, 'D', 'D', 'l', '' FROM Naracki WHERE Sifra_oe = 62 AND Sifra_nar = 55 AND Broj_nar = 1;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (62, 20, 1, 'V', '2', '2027-03-01', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT DokrID, 62, 20, 1, 1, Datum_dok, '001001', 'V', 10, 38.5, 38.5, 38.5, 38.5, 5, '002', 0, 'N'
FROM Dokr WHERE Sifra_oe = 62 AND Sifra_dok = 20 AND Broj_dok = 1;

-- a-od-scanpal: unit 62's count of 20.3.2027 (its id below the other seeds' last count, which
-- the count screens propose); the scanner's sheets of it are numbered from 5001.
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Sifra_dokK, Sifra_dokV, Broj_dok_k, Broj_dok_v)
VALUES (30, 62, '2027-03-20', 'Popis kasa', 'N', 'N', 'N', 991, 992, 0, 0);
