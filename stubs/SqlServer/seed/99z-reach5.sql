-- Stand-in for SQL Server, the procedures an audit found reached
-- (Unv4OpcTests): unit 10 and its rows.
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
-- a-azurdok with Konfig daliavtkont and divizspec D: group KNIZ10 posts unit 10's receipts (document
-- group PRIEM) by the articles' accounts (Po_Art_Kto D: the rule's 10600 with article account 10610
-- is booked on 10611, with 10620 on 10621, AvtKontArtMap), both kept by division, the VAT on 1300 and
-- the supplier's total on the document's account. Receipt 10/20/1: 2 of 100011 (division 1001,
-- account 10610) and 1 of 100012 (division 1002, account 10620) at 100, 18% VAT.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('KNIZ10', 'Knizenje 10', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('KNIZ10', 10);
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (1001, 'Divizija 1001'), (1002, 'Divizija 1002');
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint, DetalDiv) VALUES ('10600', 'Stoki 10', '660', 'D'), ('10610', 'Stoki 10 A', '660', 'D'),
    ('10611', 'Stoki 10 A po divizii', '660', 'D'), ('10620', 'Stoki 10 B', '660', 'D'), ('10621', 'Stoki 10 B po divizii', '660', 'D');
INSERT INTO AvtKontArtMap (Kto_Anal_OdAvtKont, Kto_Anal_Art, Kto_Anal_Kniz) VALUES ('10600', '10610', '10611'), ('10600', '10620', '10621');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Sifra_Div, Kto_Anal) VALUES
    ('100011', 'Stoka 10 A', 'kom', '001', '000001', 'M', 'D', 'D', 1, 100, 100, 100, 100, 100, 100, 1001, '10610'),
    ('100012', 'Stoka 10 B', 'kom', '001', '000001', 'M', 'D', 'D', 1, 100, 100, 100, 100, 100, 100, 1002, '10620');
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos, Kto_OdDok, Po_Art_Kto) VALUES
    ('KNIZ10', 'PRIEM', 1, 10, '10600', 'D', '0 dok-netobezddv', 'N', 'D'),
    ('KNIZ10', 'PRIEM', 2, 10, '1300', 'D', '2 dok-ddv', 'N', 'N'),
    ('KNIZ10', 'PRIEM', 3, 10, '2200', 'P', '9 fin-iznos', 'D', 'N');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok) VALUES
    (10, 20, 1, 'V', '2', '100001', '2200', '2024-07-10', 'Priem po divizii 10', 'N', 354, 54, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 10, '20', 1, 1, Datum_dok, '100011', 'V', 2, 100, 100, 100, 100, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 10 AND Sifra_dok = 20 AND Broj_dok = 1
UNION ALL
SELECT DokrID, 10, '20', 1, 2, Datum_dok, '100012', 'V', 1, 100, 100, 100, 100, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 10 AND Sifra_dok = 20 AND Broj_dok = 1;
