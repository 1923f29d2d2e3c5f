-- Seed of the stand-in SQL Server: unit 40's rows for the report options
-- tests (FinOdobrenijaTests). Buyer 004001 (5 %) has the invoice F-4001 (1180 with 180 VAT, March 2040)
-- on account 1200, not paid.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (40, 'Parametri 40', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Aktiven, Uces) VALUES ('004001', 'Kupuvac 40', 'Ulica 40', 'Skopje', 'D', 5);
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Danok1, Opis) VALUES
    (40, 801, 4001, 'F-4001', 10, 4001, '2040-03-01', '1200', '1', '004001', 1180, 0, '2040-03-01', 30, 180, 'Faktura 4001');
