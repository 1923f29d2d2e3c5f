-- Report procedures: unit 99 'Izvestai 99' with suppliers 009901 and 009902,
-- buyer 009903 and articles 990001 (supplier 009901, subgroup 990001) and 990002, 990003 (supplier
-- 009902, subgroups 990001 and 990002), sold in October 2027 and in October 2026 (the year before, for
-- a-prod_po_dob's comparison with the previous database).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (99, 'Izvestai 99', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena) VALUES
    ('009901', 'Dobavuvac 9901', 'Ulica 99', 'Skopje', '', '4030000009901', 'D', '1'),
    ('009902', 'Dobavuvac 9902', 'Ulica 98', 'Ohrid', '', '4030000009902', 'D', '1'),
    ('009903', 'Kupuvac 9903', 'Ulica 97', 'Bitola', '', '4030000009903', 'D', '1');
INSERT INTO Grupi (Sifra_Gr, Ime_Gr) VALUES ('990', 'Grupa 990');
INSERT INTO Podgrupi (Sifra_Podg, Ime_Podg, Sifra_Gr) VALUES ('990001', 'Podgrupa 9901', '990'), ('990002', 'Podgrupa 9902', '990');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Kto) VALUES
    ('990001', 'Brasno 99', 'kg', '002', '990001', 'M', 'D', 'D', 1, 30, 30, 50, 55, 55, 50, '009901'),
    ('990002', 'Oriz 99', 'kg', '002', '990001', 'M', 'D', 'D', 1, 40, 40, 60, 65, 65, 60, '009902'),
    ('990003', 'Voda 99', 'l', '002', '990002', 'M', 'D', 'D', 1, 10, 10, 20, 25, 25, 20, '009902');

-- Invoices (type 10) to 009903, prices without tax: 99/10/9901 of 5.10.2027, 10 flour at 50 (nab 30)
-- and 5 rice at 60 (40); 99/10/9902 of 12.10.2027, 20 water at 20 (10); 99/10/9903 of 6.10.2026,
-- 4 flour at 50 (30) and 10 water at 20 (10); each item's supplier is its article's.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (99, 10, 9901, 'I', '1', '009903', '2027-10-05', 'N', 1, 800, 'Prodazba 99-1'),
       (99, 10, 9902, 'I', '1', '009903', '2027-10-12', 'N', 1, 400, 'Prodazba 99-2'),
       (99, 10, 9903, 'I', '1', '009903', '2026-10-06', 'N', 1, 400, 'Prodazba 99-3');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, Dobav, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 99, CAST(d.Sifra_dok AS TEXT), d.Broj_dok, i.RBr, d.Datum_dok, i.Art, d.Sifra_Kup, k.Kto, d.VlIzl, i.Kolic, i.Cena, i.Cena, i.Nab, i.Nab, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 9901 AS Br, 1 AS RBr, '990001' AS Art, 10 AS Kolic, 50 AS Cena, 30 AS Nab
                  UNION ALL SELECT 9901, 2, '990002', 5, 60, 40
                  UNION ALL SELECT 9902, 1, '990003', 20, 20, 10
                  UNION ALL SELECT 9903, 1, '990001', 4, 50, 30
                  UNION ALL SELECT 9903, 2, '990003', 10, 20, 10) i ON i.Br = d.Broj_dok
JOIN KatArt k ON k.Sifra_Art = i.Art
WHERE d.Sifra_oe = 99 AND d.Sifra_dok = 10;
