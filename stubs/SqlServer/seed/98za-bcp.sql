-- Stand-in for SQL Server, seed part: the exports through bcp (a-export,
-- a-matkonobj, a-konscanpal), in unit 65 of its own.

INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (65, 'Kasa Zapad', 'M', 'M', 'N', 'N', 'Skopje');

-- The stock per unit and article: intake and issue (a-export writes Vlez - Izlez of one unit).
ALTER TABLE Lanvenex ADD COLUMN Vlez DECIMAL(18,4) DEFAULT 0;
ALTER TABLE Lanvenex ADD COLUMN Izlez DECIMAL(18,4) DEFAULT 0;
-- When an article was last changed and added (a-matkonobj sends those changed since a day).
ALTER TABLE KatArt ADD COLUMN IzmenetNa DATETIME;
ALTER TABLE KatArt ADD COLUMN DodadenNa DATETIME;
-- The price differences by document date, start and end price (a-matkonobj reads these names).
ALTER TABLE RazlCeni ADD COLUMN Datum_Dok DATETIME;
ALTER TABLE RazlCeni ADD COLUMN PocCena DECIMAL(18,4);
ALTER TABLE RazlCeni ADD COLUMN KrCena DECIMAL(18,4);

-- Unit 65's own article 65001, received into unit 65 on 10.6.2024 (100 kg at 40, 35 kg
-- issued since): it holds 100 - 35 = 65 kg at 40.
INSERT INTO KatArt (Sifra_Art, imeart, sifra_tar, Edmera, sifra_podg, Nom, malcena, Aktiven, MKProiz)
VALUES ('65001', 'Caj kamilica 65', '002', 'kg', '000001', '5310000650010', 60, 'D', 'M');
INSERT INTO Stavr (Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, MagCena)
VALUES (65, 'PRI', 1, '2024-06-10', '65001', 'V', 100, 40, 40);
INSERT INTO Lanvenex (Sifra_OE, Sifra_Art, Cena, DanCena, Vlez, Izlez) VALUES ('65', '65001', 40, 'D', 100, 35);
