-- Stand-in for SQL Server, the procedures an audit found reached (issues 40 and 42, part reach5;
-- Unv4OpcTests): unit 10 and its rows.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (10, 'Edinica 10', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Danocen, Aktiven) VALUES
    ('100001', 'Kupuvac 10', 'Ulica 10', 'Skopje', '4030000100001', 'D');
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (1001, 'Patnik 10', 'D');
-- Subgroup 100001 holds articles 100001 and 100002 (an order's "po asortiman" filter); 100003 is of
-- another subgroup.
INSERT INTO Podgrupi (Sifra_Podg, Ime_Podg, Sifra_Gr) VALUES ('100001', 'Podgrupa 10', NULL);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena) VALUES
    ('100001', 'Caj 10', 'kom', '002', '100001', 'M', 'D', 0, 40, 60, 60, 70.8, '2024-01-01 00:00:00', '2024-01-01 00:00:00'),
    ('100002', 'Kafe 10', 'kom', '002', '100001', 'M', 'D', 0, 90, 120, 120, 141.6, '2024-01-01 00:00:00', '2024-01-01 00:00:00'),
    ('100003', 'Sok 10', 'kom', '002', '000001', 'M', 'D', 0, 30, 45, 45, 53.1, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
-- Unit 10 received 30 of 100001 and issued 5 (stock 25); its open pro-forma 10/1 for client 100001
-- still takes out 4 of 100001 (reserved).
INSERT INTO Stavr (Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena) VALUES
    (10, 1, 100001, 1, '2026-12-01', '100001', 'V', 30, 40, 40, 40, 40, 18, '002', 0, 'N'),
    (10, 10, 100001, 1, '2026-12-02', '100001', 'I', 5, 60, 60, 40, 40, 18, '002', 0, 'N');
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Uces, Kasa, Rok)
VALUES (10, 10, 1, '100001', '2026-12-10', '2026-12-20', 'N', 240, 'N', 'N', 1, 0, 0, 0);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 1, '100001', 4, 60, 40, 18, '002', 0, 'N', 'N', 'kom' FROM Naracki WHERE Sifra_oe = 10 AND Sifra_nar = 10 AND Broj_nar = 1;
