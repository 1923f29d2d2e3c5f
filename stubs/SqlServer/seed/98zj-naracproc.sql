-- Orders of unit 74 (a-nar_prod) for the checks before an order is changed: 74/55/1 of 5.2.2024
-- was delivered by invoice 74/10/1 (its item links the order: Stavr.NarID, sp_DaliRealiziranaNar);
-- for 74/55/2 of 6.2.2024 the warehouse has scanned one item (MagStavr.NarID,
-- sp_Proveri_Sken_Po_Naracka). The invoice is posted, to journal 10/1 (SP_Knizen_Li_E_Dok: a-matdok
-- refuses to change it). Article 74001 is the unit's own.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (74, 'Magacin Istok', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('74001', 'Brasno 74', 'kg', '002', '000001', 'M', 'D', 'D', 1, 30, 40, 40, 40, 40, 40);
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Uces, Kasa, Rok) VALUES
    (74, 55, 1, '000001', '2024-02-05', '2024-02-10', 'N', 200, 'D', 'D', 1, 0, 0, 0),
    (74, 55, 2, '000001', '2024-02-06', '2024-02-10', 'N', 120, 'D', 'D', 1, 0, 0, 0);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 1, '74001', Broj_nar * 2 + 3, 40, 40, 5, '002', 0, 'D', 'D', 'kg' FROM Naracki WHERE Sifra_oe = 74 AND Sifra_nar = 55;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Sifra_nal, Broj_nal)
VALUES (74, 10, 1, 'I', '1', '000001', '2024-02-07', 'D', 1, 200, 10, 1);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, POsn, PTar, DanDokCena, NarID)
SELECT d.DokrID, 74, '10', 1, 1, '2024-02-07', '74001', '000001', 'I', 5, 40, 40, 40, 5, '002', 'D', n.NarID
FROM Dokr d, Naracki n WHERE d.Sifra_oe = 74 AND d.Sifra_dok = 10 AND d.Broj_dok = 1 AND n.Sifra_oe = 74 AND n.Sifra_nar = 55 AND n.Broj_nar = 1;
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, Lokacija, NarID)
SELECT NULL, 1, 74, 'I', '74001', 7, 0, 'A-01', NarID FROM Naracki WHERE Sifra_oe = 74 AND Sifra_nar = 55 AND Broj_nar = 2;
