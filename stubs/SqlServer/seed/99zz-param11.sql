-- Seed of the stand-in SQL Server (issue 53, part param11): unit 28's rows for the report options
-- tests (ParamOpc11Tests).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (28, 'Parametri 28', 'G', 'M', 'N', 'N', 'Skopje');
-- Client 002801 and article 002801; unit 28's invoices 10/1 and 10/2 to it of 1.3.2032 (2 x 100 and
-- 3 x 10 without tax), posted in journals 28/1 of 2.3.2032 and 28/2 of 1.4.2032; 10/2 received by
-- unit 28 of unit group GR28.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GR28', 'Grupa 28', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR28', 28);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('002801', 'Artikal 28', 'kom', '002', '000001', 'M', 'D', 'D', 1, 10, 10, 10, 10, 10, 10);
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven)
VALUES ('002801', 'Kupuvac 2801', 'Ulica 28', 'Skopje', '', '4030000002801', 'D');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (28, 1, '2032-03-02'), (28, 2, '2032-04-01');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (28, 10, 1, 'I', '1', '002801', 28, 1, '2032-03-01', 'N', 1, 200, 'Prodazba 28-1'),
       (28, 10, 2, 'I', '1', '002801', 28, 2, '2032-03-01', 'N', 1, 30, 'Prodazba 28-2');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 28, '10', d.Broj_dok, 1, d.Datum_dok, '002801', d.Sifra_Kup, 'I', CASE d.Broj_dok WHEN 1 THEN 2 ELSE 3 END,
       CASE d.Broj_dok WHEN 1 THEN 100 ELSE 10 END, CASE d.Broj_dok WHEN 1 THEN 100 ELSE 10 END, 0, 0, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 28 AND d.Sifra_dok = 10;
UPDATE Dokr SET Sifra_Prim = 28 WHERE Sifra_oe = 28 AND Sifra_dok = 10 AND Broj_dok = 2;
