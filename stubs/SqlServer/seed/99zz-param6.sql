-- Stand-in seed: the report options that take effect: unit 22 'Parametri 22'
-- and its packaging of June 2030, which no other area's report sees. Packaging 002201 'Zeta amb 22'
-- and 002202 'Alfa amb 22' (the names in the other order than the codes); invoice 22/10/1 to buyer
-- 000001 by carrier 000001: 3 of 002201 and 5 of 002202.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (22, 'Parametri 22', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO KatAmb (Sifra_Amb, ImeAmb, SodrziArt, VoGAmb, Povratna, DaliPlastika, Tezina_Amb) VALUES
    ('002201', 'Zeta amb 22', 0, 0, 'D', 'D', 1), ('002202', 'Alfa amb 22', 0, 0, 'D', 'D', 1);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Prev, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (22, 10, 1, 'I', '1', '000001', '000001', '2030-06-10', 'N', 1, 80, 'Prodazba 22-1');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 22, '10', 1, i.RBr, d.Datum_dok, i.Art, d.Sifra_Kup, 'I', i.Kolic, 10, 10, 10, 10, 0, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS RBr, '002201' AS Art, 3 AS Kolic UNION ALL SELECT 2, '002202', 5) i
WHERE d.Sifra_oe = 22 AND d.Sifra_dok = 10 AND d.Broj_dok = 1;
-- Brands 22 and 23, of the brand group 0022 and of none, with an article each: 002203 'Brend 22 art'
-- (wholesale 50) and 002204 'Brend 23 art' (wholesale 60).
INSERT INTO DrgPodel1 (Sifra_Drg1, Ime_drg1) VALUES ('0022', 'Brendovi 22');
INSERT INTO DrgPodel (Sifra_Drg, Ime, Sifra_drg1) VALUES (22, 'Brend 22', '0022'), (23, 'Brend 23', NULL);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Sifra_drg) VALUES
    ('002203', 'Brend 22 art', 'kom', '002', '000001', 'M', 'D', 'D', 1, 40, 40, 50, 55, 55, 50, 22),
    ('002204', 'Brend 23 art', 'kom', '002', '000001', 'M', 'D', 'D', 1, 45, 45, 60, 65, 65, 60, 23);
