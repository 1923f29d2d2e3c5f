-- Stand-in for SQL Server, issue 49 (PodelNarTests): unit 14 and its rows.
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
