-- baza5 (unit 44): rows the tests of the reached Konfig/option procedures read.
-- a-komint with Konfig dm5 D: client 004401 with two objects, deleted together.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, ImaObj) VALUES ('004401', 'Kupuvac 44', 'Ulica 44', 'Skopje', '', '', 'D', 'D');
INSERT INTO KObj (Sifra_Kup, Sifra_Obj, ImeObj, Aktiven) VALUES ('004401', 1, 'Magacin 44', 'D'), ('004401', 2, 'Prodavnica 44', 'D');
-- a-lpopis "Prevzemi" with Konfig daliboivel D: unit 44 keeps lots; receipt 44/20/4401 holds shirt 440001
-- in colour 44 size 441 twice (10 and 5) and in colour 44 size 442 once (7): lots "article colour:size".
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad, LotoviIma)
VALUES (44, 'Konfekcija 44', 'G', 'M', 'N', 'N', 'Skopje', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('440001', 'Kosula 44', 'par', '001', '940001', 'M', 'D', 'D', 1, 300, 350, 350, 400, 400, 350);
INSERT INTO Boja (Sifra_Boja, ImeBoja, SkrImeBoja, OpcStandard) VALUES (44, 'Sina 44', 'SI', 'EU');
INSERT INTO Velicina (Sifra_Velic, ImeVelic, SkrImeVelic, OpcStandard) VALUES (441, 'Mala 44', 'S', 'EU'), (442, 'Golema 44', 'L', 'EU');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (44, 20, 4401, 'V', '2', '000002', 10, 1, '2026-12-01', 'N', 0);
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Lokacija, RokRed, WHMSys, Sifra_Oe_WHM)
SELECT d.DokrID, m.Rbr, 44, 'V', '440001', m.Kolic, 1, m.Lot, '', '2027-12-01', '', 44
FROM Dokr d JOIN (SELECT 1 AS Rbr, 10 AS Kolic, '440001 44:441' AS Lot UNION ALL SELECT 2, 7, '440001 44:442' UNION ALL SELECT 3, 5, '440001 44:441') m
WHERE d.Sifra_oe = 44 AND d.Sifra_dok = 20 AND d.Broj_dok = 4401;
