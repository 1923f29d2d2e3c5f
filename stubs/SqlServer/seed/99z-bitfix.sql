-- Stand-in for SQL Server, the rows of part bitfix (Unv4OpcTests): unit 8 with order 8/10/1 of client
-- 000801, linked with the client's invoice 8/10/1 (Naracki.DokrID) but not marked realised, which
-- a-profak with Konfig DM5 refuses to change (sp_vm_moze_izm_nar).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (8, 'Edinica 8', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Danocen, Aktiven) VALUES
    ('000801', 'Kupuvac 8', 'Ulica 8', 'Skopje', '4030000000801', 'D');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200)
VALUES (8, 10, 1, 'I', '1', '000801', '2026-12-01', 'N', 1, 80);
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Uces, Kasa, Rok, DokrID)
SELECT 8, 10, 1, '000801', '2026-11-30', '2026-12-01', 'N', 80, 'N', 'D', 1, 0, 0, 0, DokrID
FROM Dokr WHERE Sifra_oe = 8 AND Sifra_dok = 10 AND Broj_dok = 1;
