-- Stand-in for SQL Server, seed part: the exports through bcp (issues 19 and 20: a-export,
-- a-matkonobj), in unit 65 of its own.

INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (65, 'Kasa Zapad', 'M', 'M', 'N', 'N', 'Skopje');

-- The stock per unit and article: intake and issue (a-export writes Vlez - Izlez of one unit).
ALTER TABLE Lanvenex ADD COLUMN Vlez DECIMAL(18,4) DEFAULT 0;
ALTER TABLE Lanvenex ADD COLUMN Izlez DECIMAL(18,4) DEFAULT 0;
-- Unit 65 holds 100 - 35 = 65 kg of 001001 at 40.
INSERT INTO Lanvenex (Sifra_OE, Sifra_Art, Cena, DanCena, Vlez, Izlez) VALUES ('65', '001001', 40, 'D', 100, 35);
