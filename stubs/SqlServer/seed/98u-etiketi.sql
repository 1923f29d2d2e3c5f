-- Seed of the labels: unit 59 "Prodavnica 59" with electronic shelf labels
-- (a-vnes-labeli, a-zal-elek-labeli, a-razl-elek-labeli) on the existing articles: orange juice
-- 002001 carries label 5901; the receipt 20/1 of 12 l of it (10.5.2024; its labels: a-pec_lab_prdok2)
-- and its price change 902/1 (12.5.2024) from 90 to 95.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (59, 'Prodavnica 59', 'M', 'M', 'D', 'N', 'Skopje');
-- Electronic shelf labels (BazaElekLabeli): one per article of a unit, its label's address.
CREATE TABLE ElekLabeli (
    Sifra_OE INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, AdrTaggy NVARCHAR(20),
    PRIMARY KEY (Sifra_OE, Sifra_Art)
);
INSERT INTO ElekLabeli (Sifra_OE, Sifra_Art, AdrTaggy) VALUES (59, '002001', '5901');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Datum_dok) VALUES (59, 20, 1, 'V', '2024-05-10');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT DokrID, 59, 20, 1, 1, '2024-05-10', '002001', 'V', 12, 90, 90, 90, 50, 0, '001', 0, 'D' FROM Dokr WHERE Sifra_oe = 59 AND Sifra_dok = 20 AND Broj_dok = 1;
INSERT INTO RazlCeni (Sifra_OE, Sifra_Razl, Broj_Razl, Broj_TrgKniga, Datum_Razl, Sifra_Art, Kolic, PocetnaCena, KrajnaCena)
VALUES (59, '902', 1, 1, '2024-05-12', '002001', 12, 90, 95);
-- The receipt's warehouse item carries the juice's serial code
-- (SpecOzn: barcode, three characters, P and the article's code) and lot 240510, for the labels by
-- a document's serial numbers (a-pecetik_serbr, a-pecetik_kontrlist).
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, SpecOzn, LotBr)
SELECT DokrID, 1, 59, 'V', '002001', 2, 0, '5310000000036001P002001', '240510' FROM Dokr WHERE Sifra_oe = 59 AND Sifra_dok = 20 AND Broj_dok = 1;
-- Two locations of unit 59 on shelf E (a-pec_lok_whm prints their labels): E-01 at x E, y 1, z 1
-- and E-02 at x E, y 1, z 2.
INSERT INTO WhmLokacija (Sifra_Oe, Lokac_ID, Solsalix_ID, Lokac_Ime, Lokac_BarKod, Lokac_Aktiven, Lokac_X, Lokac_Y, Lokac_Z) VALUES
    (59, 'E-01', 'E', 'Regal E polica 1', '2100000000590', 'D', 'E', '1', '1'),
    (59, 'E-02', 'E', 'Regal E polica 2', '2100000000591', 'D', 'E', '1', '2');
-- The orange juice's box of 6 l (packing 1, barcode 15310000000033) for its GS1 label with expiry
-- and lot (a-etik-rok-lot).
INSERT INTO ABarPak (Sifra_Art, Nom, Sifra_KatPak, OpisPak, ZaKolic, NetoTez, BrutoTez)
VALUES ('002001', '15310000000033', '1', 'Kutija 6', 6, 6, 6.3);
