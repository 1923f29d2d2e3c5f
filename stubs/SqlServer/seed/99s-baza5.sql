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
SELECT d.DokrID, m.Rbr, 44, 'V', '440001', m.Kolic, 1, m.Lot, '', '271201', '', 44
FROM Dokr d JOIN (SELECT 1 AS Rbr, 10 AS Kolic, '440001 44:441' AS Lot UNION ALL SELECT 2, 7, '440001 44:442' UNION ALL SELECT 3, 5, '440001 44:441') m
WHERE d.Sifra_oe = 44 AND d.Sifra_dok = 20 AND d.Broj_dok = 4401;
-- a-otv-rabnal with Konfig RabNSamo1Art D: work order 44/4401 for shirt 440002 (division 44), already
-- issued on receipt 44/20/4401 (DokRabNal); its article can not be changed to 440003.
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (44, 'Sivara 44');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Sifra_div)
VALUES ('440002', 'Kosula bela 44', 'par', '001', '940001', 'M', 'D', 'D', 1, 300, 350, 350, 400, 400, 350, '44'),
       ('440003', 'Kosula sina 44', 'par', '001', '940001', 'M', 'D', 'D', 1, 300, 350, 350, 400, 400, 350, '44');
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Sifra_Proiz, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan)
VALUES (44, 4401, '2026-12-01 00:00:00', '2026-12-01 00:00:00', '2026-12-20 00:00:00', 'Kosuli 44', '', 44, '2026-12-20 00:00:00',
    'N', 'N', 0, 0, NULL, 0, 0, 0, 0, 0);
INSERT INTO StaRabNal (RabNalID, Sifra_Art, Kolic, Cena, KontrSer, Kolic_Repro, Proizv_EdVreme, Potros_EdVreme, Sir_Hilz, Opis_StaRab,
    Proc_Proiz_Od_Repro, Proc_Skart_Plan, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Ozn_Dekl, Alt_Kolic)
SELECT RabNalID, '440002', 20, 400, '', 0, 0, 0, 0, '', 0, 0, 0, 0, 0, '', 0 FROM RabNal WHERE Sifra_oeRab = 44 AND Broj_RabN = 4401;
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav)
SELECT d.DokrID, r.RabNalID, 44, d.Datum_dok, 'P' FROM Dokr d, RabNal r
WHERE d.Sifra_oe = 44 AND d.Sifra_dok = 20 AND d.Broj_dok = 4401 AND r.Sifra_oeRab = 44 AND r.Broj_RabN = 4401;
