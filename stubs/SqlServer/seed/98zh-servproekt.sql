-- Seed of unit 72: the service orders' consumption by article (a-potr-servis "po artikli",
-- sp_Specif_RabNal_Servis_Tros) and the projects' review by article (a-preglproekti, sp_proekt_pregl_art).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (72, 'Servis 72', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('720001', 'Klient 72', 'Ulica 72', 'Skopje', '', '', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('72001', 'Filter 72', 'kom', '002', '000001', 'M', 'D', 'D', 1, 100, 150, 150, 150, 150, 150),
    ('72002', 'Remen 72', 'kom', '002', '000001', 'M', 'D', 'D', 1, 30, 50, 50, 50, 50, 50);

-- Service orders 72/1 (5.11.2023), 72/2 (10.3.2024) and 72/3 (20.6.2024) of client 720001, each with
-- its parts as a requisition (type 50, numbered as the order) linked to it (DokRabNal), at a stored cost:
-- 72/1 one filter 72001 at 90; 72/2 two filters at 100 and one belt 72002 at 30; 72/3 three filters at 110.
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Zatv, Opis, Sifra_Kup, ImeKlient, Garancija, Sifra_Proiz, Pomosen) VALUES
    (72, 1, '2023-11-05 00:00:00', NULL, 'Servis 1', '720001', 'Klient 72', 'N', NULL, 'N'),
    (72, 2, '2024-03-10 00:00:00', NULL, 'Servis 2', '720001', 'Klient 72', 'N', NULL, 'N'),
    (72, 3, '2024-06-20 00:00:00', NULL, 'Servis 3', '720001', 'Klient 72', 'N', NULL, 'N');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc)
SELECT 72, 50, Broj_RabN, 'I', '1', 10, 0, '720001', date(Datum_Otv), 'N', 0 FROM RabNal WHERE Sifra_oeRab = 72;
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 72, 50, d.Broj_dok, v.RBr, d.Datum_dok, v.Art, '720001', 'I', v.Kolic, v.Cena, v.Cena, v.Cena, v.Cena, 0, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS Broj, 1 AS RBr, '72001' AS Art, 1 AS Kolic, 90 AS Cena UNION ALL SELECT 2, 1, '72001', 2, 100
                  UNION ALL SELECT 2, 2, '72002', 1, 30 UNION ALL SELECT 3, 1, '72001', 3, 110) v ON v.Broj = d.Broj_dok
WHERE d.Sifra_oe = 72 AND d.Sifra_dok = 50;
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav)
SELECT d.DokrID, r.RabNalID, 72, d.Datum_dok, 'T' FROM Dokr d JOIN RabNal r ON r.Sifra_oeRab = 72 AND r.Broj_RabN = d.Broj_dok
WHERE d.Sifra_oe = 72 AND d.Sifra_dok = 50;

-- Project 007200 of client 720001 with its two receipts (type 20, incoming, so the projects' agreed /
-- realized lists, which count orders and outgoing documents of every project, stay as they are):
-- 72/20/1 of 10.2.2027 (two filters 72001 at 100, four belts 72002 at 30) and 72/20/2 of 20.2.2027
-- (one filter at 105).
INSERT INTO Proekt (Broj_Proekt, ImeProekt, Sifra_Kup, Datum_Otv) VALUES ('007200', 'Proekt 72', '720001', '2027-02-01');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc, Toc200, Broj_Proekt) VALUES
    (72, 20, 1, 'V', '2', 10, 0, '720001', '2027-02-10', 'N', 0, 320, '007200'),
    (72, 20, 2, 'V', '2', 10, 0, '720001', '2027-02-20', 'N', 0, 105, '007200');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 72, 20, d.Broj_dok, v.RBr, d.Datum_dok, v.Art, '720001', 'V', v.Kolic, v.Cena, v.Cena, v.Cena, v.Cena, 0, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS Broj, 1 AS RBr, '72001' AS Art, 2 AS Kolic, 100 AS Cena UNION ALL SELECT 1, 2, '72002', 4, 30
                  UNION ALL SELECT 2, 1, '72001', 1, 105) v ON v.Broj = d.Broj_dok
WHERE d.Sifra_oe = 72 AND d.Sifra_dok = 20;
