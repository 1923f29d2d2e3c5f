-- Report options (SttPoKomercTests), unit 36 'Komerc 36' (a-stt_pokomerc): client 003601,
-- whose present salesman is 37, takes invoice 36/10/1 of 10.3.2033 by salesman 36: 2 of 036001
-- (division 1 number 36, brand 36 of brand group 36) at 10 and 3 of 036002 (brand 37, no group) at 10.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (36, 'Komerc 36', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (36, 'Patnik 36', 'D'), (37, 'Patnik 37', 'D');
INSERT INTO Drugo1 (Sifra_1, Ime_1) VALUES (36, 'Podelba 36');
INSERT INTO DrgPodel1 (Sifra_Drg1, Ime_drg1) VALUES ('36', 'Zbiren brend 36');
INSERT INTO DrgPodel (Sifra_Drg, Ime, Sifra_drg1) VALUES (36, 'Brend 36', '36'), (37, 'Brend 37', NULL);
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, ImaObj, Sifra_Pat) VALUES
    ('003601', 'Kupuvac 3601', 'Ulica 36', 'Grad 36', '', '4030000003601', 'D', '1', 'N', 37);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Cena, sifra_drg, Drugo1) VALUES
    ('036001', 'Komerc 36-1', 'kom', '001', 'M', 'D', 'D', 1, 5, 10, 36, 36),
    ('036002', 'Komerc 36-2', 'kom', '001', 'M', 'D', 'D', 1, 5, 10, 37, NULL);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Datum_dok, DanDokCena, Kurs, Opis)
VALUES (36, 10, 1, 'I', '1', '003601', '36', '2033-03-10', 'N', 1, 'Prodazba 36');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 36, '10', 1, a.RBr, d.Datum_dok, a.Sifra_Art, '003601', 'I', a.Kolic, 10, 10, 10, 5, 18, '001', 0, 'N'
FROM Dokr d, (SELECT 1 AS RBr, '036001' AS Sifra_Art, 2 AS Kolic UNION ALL SELECT 2, '036002', 3) a
WHERE d.Sifra_oe = 36 AND d.Sifra_dok = 10 AND d.Broj_dok = 1;
