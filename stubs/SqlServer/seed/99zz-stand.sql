-- Stand-in for SQL Server, seed of StandInVrednostiTests: unit 13 and its clients' balances
-- beyond a small money value, and how far ahead a typed date may go.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (13, 'Edinica 13', 'G', 'M', 'N', 'N', 'Skopje');

-- a-matdok with Konfig prik_saldo_vednas D: client 001301 paid 2578 on an invoice of 1000 (balance
-- -1578), client 001302 owes 250000.50 (both due long ago).
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Danocen, Aktiven) VALUES
    ('001301', 'Kupuvac 13 vo plus', 'Ulica 13', 'Skopje', '4030000001301', 'D'),
    ('001302', 'Kupuvac 13 so golem dolg', 'Ulica 13', 'Skopje', '4030000001302', 'D');
INSERT INTO ANFINDOK (AnID, Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Opis) VALUES
    (1301, 13, 10, 1301, '1301', 10, 13, '2026-11-02', '1200', '1', '001301', 1000, 0, '2026-11-02', 0, 'Faktura 13'),
    (1302, 13, 30, 1302, '1302', 10, 13, '2026-11-05', '1200', '1', '001301', 0, 2578, '2026-11-05', 0, 'Uplata 13'),
    (1303, 13, 10, 1303, '1303', 10, 13, '2026-11-06', '1200', '1', '001302', 250000.5, 0, '2026-11-06', 0, 'Faktura 13 golema');

-- Typed dates may be up to 2000 days ahead (Konfig max_dni_nanapred, 5 when not set), so that the
-- examples' dates of the seeds (up to June 2031) can be typed; a date further ahead is still put back.
UPDATE Konfig SET max_dni_nanapred = 2000;
