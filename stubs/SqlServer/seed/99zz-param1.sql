-- Stand-in seed: the report options that take effect: unit 16 'Parametri 16'
-- and its invoices of May 2030, which no other area's report sees. Salesmen 16 and 17; buyer 001601
-- (town G16, type T16, objects 1 and 2) and 001602 (town G17, whose present salesman is 16); articles
-- of brand 16: 001601 'Zeta 16' (2 brand units, 0.5 kg a piece) and 001602 'Alfa 16' (3, 1.5 kg).
-- Invoices (type 10): 16/10/1 of 10.5 to 001601 object 1 by 16, 10 of 001601 at 30; 16/10/2 of 20.5
-- to 001601 object 2 by 16, 4 of 001601 at 30 and 2 of 001602 at 40; 16/10/3 of 31.5 to 001602 by 17,
-- 5 of 001602 at 40.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (16, 'Parametri 16', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (16, 'Patnik 16', 'D'), (17, 'Patnik 17', 'D');
INSERT INTO Grad (Sifra_Grad, ImeGrad) VALUES ('G16', 'Grad 16'), ('G17', 'Grad 17');
INSERT INTO Gtipkup (TipKup, ImeTipKup) VALUES ('T16', 'Tip 16');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, Sifra_Grad, TipKup, Sifra_Pat, ImaObj) VALUES
    ('001601', 'Kupuvac 1601', 'Ulica 16', 'Grad 16', '', '4030000001601', 'D', '1', 'G16', 'T16', 16, 'D'),
    ('001602', 'Kupuvac 1602', 'Ulica 17', 'Grad 17', '', '4030000001602', 'D', '1', 'G17', NULL, 16, 'N');
INSERT INTO KObj (Sifra_Kup, Sifra_Obj, ImeObj, Adresa, SMesto, Aktiven) VALUES
    ('001601', 1, 'Objekt 16-1', 'Ulica 16', 'Grad 16', 'D'), ('001601', 2, 'Objekt 16-2', 'Ulica 16', 'Grad 16', 'D');
INSERT INTO DrgPodel (Sifra_Drg, Ime) VALUES (16, 'Brend 16');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Sifra_drg, kolkudrg, tezina) VALUES
    ('001601', 'Zeta 16', 'kom', '002', '000001', 'M', 'D', 'D', 1, 20, 20, 30, 35, 35, 30, 16, 2, 0.5),
    ('001602', 'Alfa 16', 'kom', '002', '000001', 'M', 'D', 'D', 1, 25, 25, 40, 45, 45, 40, 16, 3, 1.5);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Obj, Sifra_Pat, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (16, 10, 1, 'I', '1', '001601', 1, '16', '2030-05-10', 'N', 1, 300, 'Prodazba 16-1'),
       (16, 10, 2, 'I', '1', '001601', 2, '16', '2030-05-20', 'N', 1, 200, 'Prodazba 16-2'),
       (16, 10, 3, 'I', '1', '001602', NULL, '17', '2030-05-31', 'N', 1, 200, 'Prodazba 16-3');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 16, '10', d.Broj_dok, i.RBr, d.Datum_dok, i.Art, d.Sifra_Kup, 'I', i.Kolic, i.Cena, i.Cena, i.Cena, 20, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS Br, 1 AS RBr, '001601' AS Art, 10 AS Kolic, 30 AS Cena
                  UNION ALL SELECT 2, 1, '001601', 4, 30
                  UNION ALL SELECT 2, 2, '001602', 2, 40
                  UNION ALL SELECT 3, 1, '001602', 5, 40) i ON i.Br = d.Broj_dok
WHERE d.Sifra_oe = 16 AND d.Sifra_dok = 10;

-- Financial documents of unit 16 (a-analfindok, a-kartkup): invoices F-1601 of 10.5.2030 to 001601
-- (300, by salesman 16, division 16) and F-1602 of 31.5.2030 to 001602 (200, by 17), in no journal.
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (16, 'Divizija 16');
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Sifra_Pat, Opis, Sifra_Div) VALUES
    (16, 801, 1601, 'F-1601', NULL, NULL, NULL, '1200', '1', '001601', 300, 0, '2030-05-10', 30, '16', 'Faktura 1601', '16'),
    (16, 801, 1602, 'F-1602', NULL, NULL, NULL, '1200', '1', '001602', 200, 0, '2030-05-31', 30, '17', 'Faktura 1602', NULL);

-- A receipt (type 20) of 5.5.2030 from 001602 (town G17), 1 of 001601 at 20: a-analmatdok "Po grad"
-- puts it after the invoices to 001601 (town G16).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (16, 20, 1, 'V', '2', '001602', '2030-05-05', 'N', 1, 20, 'Priem 16-1');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 16, '20', 1, 1, d.Datum_dok, '001601', '001602', 'V', 1, 20, 20, 20, 20, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 16 AND d.Sifra_dok = 20 AND d.Broj_dok = 1;
