-- Stand-in for SQL Server, the helper procedures (Unv*.vb) behind the screens' Konfig switches, round 4
-- (issue 40; Unv3OpcTests): unit 45 and its rows.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (45, 'Edinica 45', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Danocen, Aktiven) VALUES
    ('004501', 'Kupuvac 45', 'Ulica 45', 'Skopje', '4030000004501', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena) VALUES
    ('450001', 'Artikl 45', 'kom', '002', '000001', 'M', 'D', 0, 80, 100, 100, 118, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
