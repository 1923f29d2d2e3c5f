-- Seed of ProcStandInTests (the procedures the stand-in had no file for): client 000080
-- with its tax and registration numbers (a-komint refuses another client with either:
-- sp_ProvKupIstDanocen, sp_ProvKupIstMatBr); unit 80's order 80/55/1, taken whole into invoice
-- 80/10/1 (its item links the order, Stavr.NarID; the realisation row StaNaracReal marks the item
-- and the order realised), which deleting the invoice clears (sp_BrisiStaNaracReal_PoDokrId).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (80, 'Magacin 80', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, MatBr, Aktiven)
VALUES ('000080', 'Kupuvac 80', 'Ulica 80', 'Skopje', '', '4080000000001', '8000001', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('80001', 'Brasno 80', 'kg', '002', '000001', 'M', 'D', 'D', 1, 30, 40, 40, 40, 40, 40);
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Uces, Kasa, Rok, Realiziran) VALUES
    (80, 55, 1, '000080', '2024-04-01', '2024-04-05', 'N', 200, 'D', 'D', 1, 0, 0, 0, 'D');
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera, Realiziran, Realiz_Kolic)
SELECT NarID, 1, '80001', 5, 40, 40, 5, '002', 0, 'D', 'D', 'kg', 'D', 5 FROM Naracki WHERE Sifra_oe = 80 AND Sifra_nar = 55 AND Broj_nar = 1;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200)
VALUES (80, 10, 1, 'I', '1', '000080', '2024-04-02', 'D', 1, 200);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, POsn, PTar, DanDokCena, NarID)
SELECT d.DokrID, 80, '10', 1, 1, '2024-04-02', '80001', '000080', 'I', 5, 40, 40, 40, 5, '002', 'D', n.NarID
FROM Dokr d, Naracki n WHERE d.Sifra_oe = 80 AND d.Sifra_dok = 10 AND d.Broj_dok = 1 AND n.Sifra_oe = 80 AND n.Sifra_nar = 55 AND n.Broj_nar = 1;
INSERT INTO StaNaracReal (NarId, Sifra_Art, DokrId, Kolic, Kolic_BO, Sifra_Nar, Datum_Real, Opis_Real, Ozn_Real)
SELECT n.NarID, '80001', d.DokrID, 5, 0, '55', '2024-04-02', '', ''
FROM Dokr d, Naracki n WHERE d.Sifra_oe = 80 AND d.Sifra_dok = 10 AND d.Broj_dok = 1 AND n.Sifra_oe = 80 AND n.Sifra_nar = 55 AND n.Broj_nar = 1;
