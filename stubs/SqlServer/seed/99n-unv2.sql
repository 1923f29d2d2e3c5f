-- Stand-in for SQL Server, the helper procedures the document screens call behind Konfig switches
-- (Unv*.vb; Unv2OpcTests): unit 76 and its rows.
-- The unit gives three discounts on its documents (Rabati3 3), none of them by quantity ranges.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad, Rabati3)
VALUES (76, 'Edinica 76', 'G', 'M', 'N', 'N', 'Skopje', '3');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Danocen, Aktiven) VALUES
    ('007601', 'Kupuvac 76', 'Ulica 76', 'Skopje', '4030000007601', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena) VALUES
    ('760001', 'Artikl 76', 'kom', '002', '000001', 'M', 'D', 0, 80, 100, 100, 118, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
-- 760001 is an article of the quantity discount (KolicRabTip K), 760002 an ordinary one; 760001
-- costs 90 from 10 pieces on (KolicUslCeni, for every client).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena) VALUES
    ('760002', 'Artikl 76 B', 'kom', '002', '000001', 'M', 'D', 0, 80, 100, 100, 118, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
INSERT INTO KolicRabTip (Sifra_Art, KolicRabTip) VALUES ('760001', 'K');
INSERT INTO KolicUslCeni (Sifra_Art, Sifra_Kup, OdKolic, Cena, Datum_Od, Datum_Do) VALUES ('760001', NULL, 10, 90, '2024-01-01', NULL);
-- An earlier invoice of unit 76, number 7600: the unit's new documents are numbered from 7601.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, DanDokCena, Pec_Fisc, Toc200)
VALUES (76, 10, 7600, 'I', '1', '2024-01-05', 'N', 0, 0);
-- Client 007602 of client type 76 and article 760003 of group 76 (KatArt.Drugo1, one piece a
-- pack): type 76 gets 7 % base discount on group 76 (Konfig RabatPoPodelArt, PodelArtZaRabat P).
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Danocen, Aktiven, Sifra_Tip) VALUES
    ('007602', 'Kupuvac 76 B', 'Ulica 76', 'Skopje', '4030000007602', 'D', '76');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, imakomerc, Drugo1, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena) VALUES
    ('760003', 'Artikl 76 C', 'kom', '002', '000002', 'M', 'D', 0, 1, 76, 80, 100, 100, 118, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
INSERT INTO Usl_Komerc_Per (VlIzl, Tip_Sif_Kup, Sif_Kup_Gen, Tip_Sif_Art, Sif_Art_Gen, Datum_Od, Rok_Dosp, Uces, DanCena, DanMalCena)
VALUES ('I', 'T', '76', 'P', '76', '2024-01-01 00:00:00', 0, 7, 'N', 'N');
-- Client 007601's conditions: 4 % on subgroup 000001, 6 % on article 760001 itself, 5 % on 760003
-- (subgroup 000002); client type 76's 3 % on subgroup 000002 (Konfig TipCen, usl_ceni_fix_map).
INSERT INTO Usl_Komerc_Per (VlIzl, Tip_Sif_Kup, Sif_Kup_Gen, Tip_Sif_Art, Sif_Art_Gen, Datum_Od, Rok_Dosp, Uces, DanCena, DanMalCena) VALUES
    ('I', 'K', '007601', '3', '000001', '2024-01-01 00:00:00', 0, 4, 'N', 'N'),
    ('I', 'K', '007601', 'A', '760001', '2024-01-01 00:00:00', 0, 6, 'N', 'N'),
    ('I', 'K', '007601', 'A', '760003', '2024-01-01 00:00:00', 0, 5, 'N', 'N'),
    ('I', 'T', '76', '3', '000002', '2024-01-01 00:00:00', 0, 3, 'N', 'N');
-- Article 760004: bought by unit 76 at 70 from 007601 on receipt 76/20/7600 and sold to it at 111
-- less 2 % on invoice 76/10/7599 (the last prices a-matdok proposes).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena) VALUES
    ('760004', 'Artikl 76 D', 'kom', '002', '000002', 'M', 'D', 0, 80, 100, 100, 118, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc, Toc200)
VALUES (76, 20, 7600, 'V', '2', '007601', '2024-02-01', 'N', 0, 700), (76, 10, 7599, 'I', '1', '007601', '2024-03-01', 'N', 0, 1087.8);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, Uces, POsn, PTar, DanDokCena)
SELECT DokrID, 76, 20, 7600, 1, '2024-02-01', '760004', '007601', 'V', 10, 70, 70, 100, 0, 5, '002', 'N' FROM Dokr WHERE Sifra_oe = 76 AND Sifra_dok = 20 AND Broj_dok = 7600;
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, Uces, POsn, PTar, DanDokCena)
SELECT DokrID, 76, 10, 7599, 1, '2024-03-01', '760004', '007601', 'I', 10, 111, 111, 100, 2, 5, '002', 'N' FROM Dokr WHERE Sifra_oe = 76 AND Sifra_dok = 10 AND Broj_dok = 7599;
