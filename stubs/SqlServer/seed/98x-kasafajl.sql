-- Stand-in for SQL Server, seed part: the register's files, the scanner's order prints and its
-- count sheets, in unit 62 of their own, with days of 2027.

-- Market 62 is unit 62 (a-raskn posts a register's file of market 62 into its documents 100/101).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad, Sifra_Mark)
VALUES (62, 'Kasa Sever', 'M', 'M', 'N', 'N', 'Skopje', 62);

-- a-naracka_scan: buyer 000001's order 62/55/1 of 12.3.2027 (flour 4 kg at 55 from location A-01,
-- juice 2 l at 75). Unit 62 holds no stock (the article cards list every unit's items).
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs)
VALUES (62, 55, 1, '000001', '2027-03-12', '2027-03-15', 'N', 370, 'D', 'D', 1);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera, Lokacija)
SELECT NarID, 1, '001001', 4, 55, 55, 5, '002', 0, 'D', 'D', 'kg', 'A-01' FROM Naracki WHERE Sifra_oe = 62 AND Sifra_nar = 55 AND Broj_nar = 1
UNION ALL SELECT NarID, 2, '002001', 2, 75, 75, 18, '001', 0, 'D', 'D', 'l', '' FROM Naracki WHERE Sifra_oe = 62 AND Sifra_nar = 55 AND Broj_nar = 1;

-- a-od-scanpal: unit 62's count of 20.3.2027 (its id below the other seeds' last count, which
-- the count screens propose); the scanner's first sheet of it gets number 1.
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Sifra_dokK, Sifra_dokV, Broj_dok_k, Broj_dok_v)
VALUES (30, 62, '2027-03-20', 'Popis kasa', 'N', 'N', 'N', 991, 992, 0, 0);
-- Its count of 22.3.2027 is closed: no sheet may be added to it.
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Sifra_dokK, Sifra_dokV, Broj_dok_k, Broj_dok_v)
VALUES (31, 62, '2027-03-22', 'Popis kasa zatvoren', 'N', 'D', 'N', 991, 992, 0, 0);
