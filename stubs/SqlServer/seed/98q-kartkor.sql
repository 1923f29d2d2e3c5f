-- Customer cards and loyalty (KartKorTests). Own codes only: unit 55, client
-- 550001, card holders 550000xx; dates in 2024.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (55, 'Kartici korisnici', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('550001', 'Klub Kartici', 'Ulica 55', 'Skopje', '', '', 'D');

-- Client 550001's two holders in unit 55 (type 0008): 55000001 charged 300 and paid 100 on
-- account (a-grpuplkor closes the 200 left), 55000002 charged 150.
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor)
VALUES (55, '55000001', 'Vesna Klubska', 'Skopje', '5501990455001', 'D', 4000, '550001', '0008'),
       (55, '55000002', 'Goran Klubski', 'Veles', '5502990455002', 'D', 4000, '550001', '0008');
INSERT INTO KartProm VALUES (1, 55, '55000001', 1, '2024-05-10', 5501, 300, 0, 'F', '550001'),
    (1, 55, '55000001', 99, '2024-05-20', 5501, 0, 100, 'U', '550001'),
    (1, 55, '55000002', 1, '2024-05-12', 5502, 150, 0, 'F', '550001');

-- The register's sales on those cards in unit 55 (a-top_poart_kartkor, a-spec_prod_po_kor_sos) of
-- two own articles: 3.6.2024 receipt 1 on 55000001: coffee 550001 4 pieces at 55 and tea 550002 1
-- at 75; 5.6.2024 receipt 2 on 55000002: tea 550002 3 at 75.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Nom) VALUES
    ('550001', 'Kafe 55 200g', 'kom', '002', '000001', 'M', 'D', 'D', 1, 40, 40, 55, 55, 55, 55, ''),
    ('550002', 'Caj 55 20 kesi', 'kom', '002', '000001', 'M', 'D', 'D', 1, 50, 50, 75, 75, 75, 75, '');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc, Sifra_Kor)
VALUES (55, 10, 1, 'I', '1', '550001', '2024-06-03', 'N', 0, '55000001'),
       (55, 10, 2, 'I', '1', '550001', '2024-06-05', 'N', 0, '55000002');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 55, 10, d.Broj_dok, s.RBr, d.Datum_dok, s.Art, '550001', 'I', s.Kolic, s.Cena, s.Cena, 0, 0, 18, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS Broj, 1 AS RBr, '550001' AS Art, 4 AS Kolic, 55 AS Cena UNION ALL SELECT 1, 2, '550002', 1, 75
                  UNION ALL SELECT 2, 1, '550002', 3, 75) s ON s.Broj = d.Broj_dok
WHERE d.Sifra_oe = 55 AND d.Sifra_dok = 10;

-- a-prom_kartkor stamps the change (IzmenetNa, IzmenetOd) on the holders it changes, and sets the
-- limit under the program's column name Novi_Limi: kept equal to Nov_Limit, which the procedures use.
ALTER TABLE KartKor ADD COLUMN IzmenetNa DATETIME;
ALTER TABLE KartKor ADD COLUMN IzmenetOd NVARCHAR(50);
ALTER TABLE KartKor ADD COLUMN Novi_Limi DECIMAL(18,2);
UPDATE KartKor SET Novi_Limi = Nov_Limit;
CREATE TRIGGER KartKor_Novi_Limi_Vnes AFTER INSERT ON KartKor BEGIN UPDATE KartKor SET Novi_Limi = NEW.Nov_Limit WHERE rowid = NEW.rowid; END;
CREATE TRIGGER KartKor_Nov_Limit AFTER UPDATE OF Nov_Limit ON KartKor BEGIN UPDATE KartKor SET Novi_Limi = NEW.Nov_Limit WHERE rowid = NEW.rowid; END;
CREATE TRIGGER KartKor_Novi_Limi AFTER UPDATE OF Novi_Limi ON KartKor BEGIN UPDATE KartKor SET Nov_Limit = NEW.Novi_Limi WHERE rowid = NEW.rowid; END;

-- The club's e-mail list (a-mail_jalvarex) reads unit 1's holders of card type 77 with an address:
-- 55000011 and 55000012 (one address not valid), client 550001.
INSERT INTO TipKartKor (Sifra_TipKartKor, Ime_TipKartKor, DaliPersDetali) VALUES ('77', 'Klub e-posta', 'D');
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor, EMail)
VALUES (1, '55000011', 'Ana Postenska', 'Skopje', '5511990455011', 'D', 0, '550001', '77', 'ana55@example.invalid'),
       (1, '55000012', 'Boris Bezadresa', 'Skopje', '5512990455012', 'D', 0, '550001', '77', 'boris-bez-adresa');
