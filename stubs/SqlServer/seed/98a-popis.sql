-- Stock counts worked through (a-rpopis, a-zpopis, a-opopis and the count reports):
-- warehouse unit 37 of its own, its stock of early 2025 and two counts of it.

-- The processed count (a-rpopis): per article the counted quantity (Popis), the book stock on
-- the count's day (KnigSost), the price and tariff it is valued at.
CREATE TABLE RPopis (
    IDPopis INT NOT NULL, Sifra_art NVARCHAR(20) COLLATE NOCASE, Popis DECIMAL(18,4), KnigSost DECIMAL(18,4),
    Cena DECIMAL(18,6), DanCena NVARCHAR(1), POsn DECIMAL(9,2), Sifra_Tar NVARCHAR(3),
    KontrSer NVARCHAR(30), Sifra_Boja NVARCHAR(10), Sifra_Velic NVARCHAR(10)
);
-- The day of the stock a count was processed against (SP_IzmeniPopis2).
ALTER TABLE Popis ADD COLUMN DatZal DATETIME;

INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (37, 'Popis magacin', 'G', 'M', 'N', 'N', 'Skopje');
-- Receipt 20/1 of March 2025: 50 kg sugar, the unit's only stock. (No other article: the stock
-- cards of the other areas count every unit's items of theirs.)
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, Opis, DanDokCena, Pec_Fisc)
VALUES (37, 20, 1, 'V', '2', '2025-03-10', 'Priem za popis', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 37, 20, 1, 1, d.Datum_dok, '001002', 'V', 50, 45, 45, 45, 45, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 37 AND d.Sifra_dok = 20 AND d.Broj_dok = 1;

-- Count 37 (31.03.2025), partial, processed: sheet 1 flour 5 and sugar 47, sheet 2 juice 4;
-- against the book stock: sugar 3 short, flour 5 and juice 4 over, at the wholesale prices.
-- Count 38 (30.06.2025): its sheet (sugar 48, juice 3) changed since, not yet processed.
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Sifra_dokK, Sifra_dokV, Broj_dok_k, Broj_dok_v, DatZal)
VALUES (37, 37, '2025-03-31', 'Popis prv kvartal', 'N', 'N', 'N', 991, 992, 0, 0, '2025-03-31'),
       (38, 37, '2025-06-30', 'Popis vtor kvartal', 'N', 'N', 'D', 991, 992, 0, 0, NULL);
INSERT INTO LPopis (IDPopis, Broj, Rbr, Sifra_art, Popis)
VALUES (37, 1, 1, '001001', 5), (37, 1, 2, '001002', 47), (37, 2, 1, '002001', 4), (38, 1, 1, '001002', 48), (38, 1, 2, '002001', 3);
INSERT INTO RPopis (IDPopis, Sifra_art, Popis, KnigSost, Cena, DanCena, POsn, Sifra_Tar)
VALUES (37, '001001', 5, 0, 55, 'N', 5, '002'), (37, '001002', 47, 50, 60, 'N', 5, '002'), (37, '002001', 4, 0, 75, 'N', 18, '001');

-- Inventory of the points of sale (a-popL_inventar, a-popA_inventar): list 1 of unit 37 of
-- 15.04.2025 found refrigerator 100001 (seed 92-uslovi.sql) with its client 000001.
CREATE TABLE InvPopis (
    Sifra_Oe INT NOT NULL, BrojInvP INT NOT NULL, Datum_InvP DATETIME, Sifra_Kup NVARCHAR(10) COLLATE NOCASE,
    Sifra_Obj INT, Sifra_Mest NVARCHAR(6) COLLATE NOCASE, Popis DECIMAL(18,4)
);
INSERT INTO InvPopis VALUES (37, 1, '2025-04-15', '000001', NULL, '100001', 1);
