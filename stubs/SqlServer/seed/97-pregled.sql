-- The code-table lists of a-pdrugimat (PregledTests): one stored code in each table that has none
-- from the other seeds, and the lookup views lkp_<T> that sp_Matic_Pregled reads for the tables
-- that had none (markets, customs tariff numbers, account groups).
INSERT INTO Nivo (Sifra_Nivo, ImeNivo) VALUES ('97', 'Maloprodazba');
INSERT INTO Grad (Sifra_Grad, ImeGrad) VALUES ('9700', 'Skopje');
INSERT INTO GRegion (Sifra_Reg, ImeRegion) VALUES ('97', 'Skopski region');
INSERT INTO Klas (Kto_Klas, ImeKlasa) VALUES ('9', 'Vonbilansna evidencija');
INSERT INTO Sint (Kto_Sint, ImeSint) VALUES ('970', 'Vonbilansni sredstva');
INSERT INTO GrAnal (Kto_GrAn, ImeGrAn) VALUES ('97', 'Vonbilansni');
INSERT INTO Marketi (Sifra_Mark, ImeMark) VALUES ('000097', 'Market Karpos');
INSERT INTO CBroevi (CarBroj, Ime) VALUES ('2201100000', 'Mineralna voda');
CREATE VIEW IF NOT EXISTS lkp_Marketi AS SELECT Sifra_Mark AS Sifra, ImeMark AS Ime, '' AS Ime2 FROM Marketi;
CREATE VIEW IF NOT EXISTS lkp_CBroevi AS SELECT CarBroj AS Sifra, Ime, Ime2 FROM CBroevi;
CREATE VIEW IF NOT EXISTS lkp_GrAnal AS SELECT Kto_GrAn AS Sifra, ImeGrAn AS Ime, ImeGrAn2 AS Ime2 FROM GrAnal;
