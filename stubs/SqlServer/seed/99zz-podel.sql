-- Stand-in for SQL Server, PodelNarTests: unit 14 and its rows.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (14, 'Edinica 14', 'G', 'M', 'N', 'N', 'Skopje');
-- An order's delivery assignment (SP_Postavi_Nalog_Ispor; SP_PodigniNaracki reads it back): the
-- document type, invoicing and receiving unit it is delivered by, the operator and the description.
ALTER TABLE Naracki ADD COLUMN Sifra_Za_Dok NVARCHAR(10);
ALTER TABLE Naracki ADD COLUMN Sifra_Za_Org NVARCHAR(10);
ALTER TABLE Naracki ADD COLUMN Sifra_Za_Prim NVARCHAR(10);
ALTER TABLE Naracki ADD COLUMN Sifra_Oper_Oper NVARCHAR(10);
ALTER TABLE Naracki ADD COLUMN Opis_Ispor NVARCHAR(100);
-- a-podelnar: the approved buyer's order 14/55/1 of client 000001, 5 kg of flour at 55 and 2 l of
-- juice at 75, to be delivered on 20.12.2026.
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs,
    Uces, Kasa, Rok, SiteTros, Prevoz, Osiguruv, Carina, Spedicija, Dat_Isporaka)
VALUES (14, 55, 1, '000001', '2026-12-10', '2026-12-20', 'O', 425, 'D', 'D', 1, 0, 0, 0, 0, 0, 0, 0, 0, '2026-12-20');
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 1, '001001', 5, 55, 55, 5, '002', 0, 'D', 'D', 'kg' FROM Naracki WHERE Sifra_oe = 14 AND Sifra_nar = 55 AND Broj_nar = 1;
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 2, '002001', 2, 75, 75, 18, '001', 0, 'D', 'D', 'l' FROM Naracki WHERE Sifra_oe = 14 AND Sifra_nar = 55 AND Broj_nar = 1;
-- Unit 14's own article.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena) VALUES
    ('140001', 'Oriz 14', 'kg', '002', '000001', 'M', 'D', 0, 40, 55, 55, 57.75, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
-- a-magstavr with Konfig poc_dat_whm10: unit 14's receipt 14/20/1 put 5 of 140001, lot L14-1,
-- status 1, on location A-01, and its issue 14/10/1 took 4 of them from there, each saved as the
-- program writes them (an issue's quantity positive, VlIzl I): A-01 keeps 1 of L14-1.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (14, 20, 1, 'V', '2', 10, 0, '2026-12-01', 'N', 0), (14, 10, 1, 'I', '1', 10, 0, '2026-12-02', 'N', 0);
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Sifra_KatStatus, Lokacija, RokRed, WHMSys, Sifra_Oe_WHM)
SELECT d.DokrID, 1, 14, d.VlIzl, '140001', CASE d.Sifra_dok WHEN 20 THEN 5 ELSE 4 END, 0, 'L14-1', '1', 'A-01', '271231', 'D', 14
FROM Dokr d WHERE d.Sifra_oe = 14 AND d.Broj_dok = 1 AND d.Sifra_dok IN (10, 20);
-- a-kartart, 140001 in unit 14: received 100 at 40 on 5.11.2026 (before a card from 15.11), 50 at
-- 40 on 1.12 and issued 30 at 55 on 5.12, each item under its document 14/20/2, 14/20/3, 14/10/2.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc, Toc200)
VALUES (14, 20, 2, 'V', '2', 10, 0, '2026-11-05', 'N', 0, 4000), (14, 20, 3, 'V', '2', 10, 0, '2026-12-01', 'N', 0, 2000),
       (14, 10, 2, 'I', '1', 10, 0, '2026-12-05', 'N', 0, 1650);
INSERT INTO Stavr (Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena) VALUES
    (14, 20, 2, 1, '2026-11-05', '140001', 'V', 100, 40, 40, 40, 40, 5, '002', 0, 'N'),
    (14, 20, 3, 1, '2026-12-01', '140001', 'V', 50, 40, 40, 40, 40, 5, '002', 0, 'N'),
    (14, 10, 2, 1, '2026-12-05', '140001', 'I', 30, 55, 55, 40, 40, 5, '002', 0, 'N');
UPDATE Stavr SET DokrID = (SELECT d.DokrID FROM Dokr d WHERE d.Sifra_oe = 14 AND d.Sifra_dok = Stavr.Sifra_Dok AND d.Broj_dok = Stavr.Broj_Dok)
WHERE Sifra_OE = 14 AND DokrID IS NULL;
