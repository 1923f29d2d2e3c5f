-- Stand-in seed for the automatic accounting (AvtKontTests, obrKniz, a-azurdok with
-- Konfig daliavtkont D), all in unit 66.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (66, 'Avtomatsko kontiranje', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('KNIZ66', 'Knizenje 66', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('KNIZ66', 66);
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('66120', 'Kupuvaci 66', '120'), ('66230', 'DDV za plakanje 66', '230'),
    ('66760', 'Prihodi od uslugi 66', '760'), ('66761', 'Prihodi od servis 66', '760');

-- Non-material documents (TipDok DaliMater N: sp_DajNematerDokZaAzur, sp_IznPoTarPoNematerDok*):
-- type 660 (service invoice, document group USLUGA66) posts the client's total on the document's
-- account, the services without tax on 66760 and the VAT on 66230. Invoice 66/660/1: 2 hours of
-- service 66001 at 150 and 1 of 66002 at 100, 18% VAT. Type 661 (document group USLART66) posts
-- the services by their articles' accounts (Po_Art_Kto D); its invoice 66/661/1 is of service
-- 66003, which names no account.
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Sif_GrDok, KoeKto) VALUES
    (660, 'Usluzna faktura 66', 10, 'FAKTURA ZA USLUGI', 'N', 'N', '+', 'I', '1', '1', 'D', 'N', 'N', 'D', 'USLUGA66', '66120'),
    (661, 'Servisna faktura 66', 10, 'FAKTURA ZA SERVIS', 'N', 'N', '+', 'I', '1', '1', 'D', 'N', 'N', 'D', 'USLART66', '66120');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Kto_Anal) VALUES
    ('66001', 'Montaza 66', 'h', '001', '000001', 'U', 'D', 'N', 1, 0, 150, 150, 150, 150, 150, '66761'),
    ('66002', 'Prevoz 66', 'h', '001', '000001', 'U', 'D', 'N', 1, 0, 100, 100, 100, 100, 100, '66761'),
    ('66003', 'Servis 66', 'h', '001', '000001', 'U', 'D', 'N', 1, 0, 50, 50, 50, 50, 50, NULL);
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos, Kto_OdDok, Po_Art_Kto) VALUES
    ('KNIZ66', 'USLUGA66', 1, 10, '66120', 'D', '9 fin-iznos', 'D', 'N'),
    ('KNIZ66', 'USLUGA66', 2, 10, '66760', 'P', '0 dok-netobezddv', 'N', 'N'),
    ('KNIZ66', 'USLUGA66', 3, 10, '66230', 'P', '2 dok-ddv', 'N', 'N'),
    ('KNIZ66', 'USLART66', 1, 10, '66120', 'D', '9 fin-iznos', 'D', 'N'),
    ('KNIZ66', 'USLART66', 2, 10, '66760', 'P', '0 dok-netobezddv', 'N', 'D'),
    ('KNIZ66', 'USLART66', 3, 10, '66230', 'P', '2 dok-ddv', 'N', 'N');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok) VALUES
    (66, 660, 1, 'I', '1', '000001', '66120', '2024-05-10', 'Uslugi 66', 'N', 472, 72, 15),
    (66, 661, 1, 'I', '1', '000001', '66120', '2024-05-12', 'Servis 66', 'N', 59, 9, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 66, '660', 1, 1, '2024-05-10', '66001', 'I', 2, 150, 150, 0, 0, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 660 AND Broj_dok = 1
UNION ALL
SELECT DokrID, 66, '660', 1, 2, '2024-05-10', '66002', 'I', 1, 100, 100, 0, 0, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 660 AND Broj_dok = 1
UNION ALL
SELECT DokrID, 66, '661', 1, 1, '2024-05-12', '66003', 'I', 1, 50, 50, 0, 0, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 661 AND Broj_dok = 1;

-- Summary documents (TipDok Dali_Accru D: sp_DajDokZbZaAzur, sp_PodigniDokrZbStaZaAzur): the
-- summary invoice of services 66/665/5 (DokrZb, document group ZBIR66) gathers the service notes
-- 665/6 and 665/7 (Dokr, 1 and 2 hours of 66001 at 150, 18% VAT). The summary posts its client's
-- total on its account and its VAT (rules of rate 15: the header takes Danok1 for a rate of 15 or
-- more, and the notes, all at 18, pass them over); each note posts its services without tax at 18
-- on 66760 (the header posts that rule at 0).
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Sif_GrDok, KoeKto, Dali_Accru) VALUES
    (665, 'Zbirna usluzna faktura 66', 10, 'ZBIRNA FAKTURA ZA USLUGI', 'N', 'N', '+', 'I', '1', '1', 'D', 'N', 'N', 'D', 'ZBIR66', '66120', 'D');
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos, Kto_OdDok, Po_Art_Kto, POsn) VALUES
    ('KNIZ66', 'ZBIR66', 1, 10, '66120', 'D', '9 fin-iznos', 'D', 'N', 15),
    ('KNIZ66', 'ZBIR66', 2, 10, '66230', 'P', '2 dok-ddv', 'N', 'N', 15),
    ('KNIZ66', 'ZBIR66', 3, 10, '66760', 'P', '0 dok-netobezddv', 'N', 'N', 18);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok) VALUES
    (66, 665, 6, 'I', '1', '000001', '2024-06-03', 'Ispratnica 66/6', 'N', 177, 27, 15),
    (66, 665, 7, 'I', '1', '000001', '2024-06-04', 'Ispratnica 66/7', 'N', 354, 54, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 66, '665', Broj_dok, 1, Datum_dok, '66001', 'I', Broj_dok - 5, 150, 150, 0, 0, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 665;
INSERT INTO DokrZb (Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Rok_Dosp, Sifra_Kup, Kasa, Kto, Toc200, Danok1, Danok2, Opis)
VALUES (66, 665, 5, '2024-06-05', 15, '000001', 0, '66120', 531, 81, 0, 'Zbirna 66');
INSERT INTO DokrZbSta (Sifra_OE, Sifra_Dok, Broj_Dok, Rbr, DokrID)
SELECT 66, 665, 5, Broj_dok - 5, DokrID FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 665;
UPDATE Dokr SET DokrZbId = (SELECT DokrZbID FROM DokrZb WHERE Sifra_OE = 66 AND Sifra_Dok = 665 AND Broj_Dok = 5) WHERE Sifra_oe = 66 AND Sifra_dok = 665;

-- One document split over its articles' divisions (Konfig divizspec D: sp_DajDokZaAzur's BrDiv and
-- Sifra_Div_OdArt, sp_IznPoTarPoDokPoDivOdArt): group KNIZ66 posts unit 66's receipts (document
-- group PRIEM) with the goods' value on 66600, kept by division (Anal DetalDiv D), the VAT on 1300
-- and the supplier's total on the document's account. Receipt 66/20/1: 2 of 66011 (division 661)
-- and 1 of 66012 (division 662) at 100, 18% VAT; receipt 66/20/2 adds 1 of 66013, of no division.
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (661, 'Divizija 661'), (662, 'Divizija 662');
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint, DetalDiv) VALUES ('66600', 'Stoki 66', '660', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Sifra_Div) VALUES
    ('66011', 'Stoka 66 A', 'kom', '001', '000001', 'M', 'D', 'D', 1, 100, 100, 100, 100, 100, 100, 661),
    ('66012', 'Stoka 66 B', 'kom', '001', '000001', 'M', 'D', 'D', 1, 100, 100, 100, 100, 100, 100, 662),
    ('66013', 'Stoka 66 V', 'kom', '001', '000001', 'M', 'D', 'D', 1, 100, 100, 100, 100, 100, 100, NULL);
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos, Kto_OdDok, Po_Art_Kto) VALUES
    ('KNIZ66', 'PRIEM', 1, 10, '66600', 'D', '0 dok-netobezddv', 'N', 'N'),
    ('KNIZ66', 'PRIEM', 2, 10, '1300', 'D', '2 dok-ddv', 'N', 'N'),
    ('KNIZ66', 'PRIEM', 3, 10, '2200', 'P', '9 fin-iznos', 'D', 'N');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok) VALUES
    (66, 20, 1, 'V', '2', '000002', '2200', '2024-07-10', 'Priem po divizii 66', 'N', 354, 54, 15),
    (66, 20, 2, 'V', '2', '000002', '2200', '2024-07-11', 'Priem bez divizija 66', 'N', 236, 36, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 66, '20', Broj_dok, 1, Datum_dok, '66011', 'V', 2 - (Broj_dok - 1), 100, 100, 100, 100, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 20
UNION ALL
SELECT DokrID, 66, '20', 1, 2, Datum_dok, '66012', 'V', 1, 100, 100, 100, 100, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 20 AND Broj_dok = 1
UNION ALL
SELECT DokrID, 66, '20', 2, 2, Datum_dok, '66013', 'V', 1, 100, 100, 100, 100, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 20 AND Broj_dok = 2;

-- The articles' accounts taken as they are (rules by the articles' accounts, Po_Art_Kto D):
-- Konfig KtoTrosKup D (sp_IznPoTarPoDokPoArtKtoTros) posts the goods of a cost invoice (type 662,
-- document group TROS66) on its supplier's cost account (Komint Sopst_mesto: 660001's 66710), and a
-- document group listed in Konfig KtoOdGrpKnizGrDok (type 663, group GRP66;
-- sp_IznPoTarPoDokPoArtKtoGrp) on the account of its articles' group (Grupi Kto_Anal_Grp: group
-- 001's 66720, which no other part reads). Invoices 66/662/1 and 66/663/1: 1 of 66021 (subgroup
-- 000001 of group 001) at 100, 18% VAT.
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('66700', 'Trosoci 66', '660'), ('66710', 'Trosoci za materijal 66', '660'),
    ('66720', 'Trosoci na grupa 66', '660');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, Sopst_mesto) VALUES ('660001', 'Dobavuvac 66', 'Ulica 66', 'Skopje', '', '', 'D', '66710');
UPDATE Grupi SET Kto_Anal_Grp = '66720' WHERE Sifra_Gr = '001';
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Kto_Anal) VALUES
    ('66021', 'Materijal 66', 'kom', '001', '000001', 'M', 'D', 'D', 1, 100, 100, 100, 100, 100, 100, '66700');
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Sif_GrDok, KoeKto) VALUES
    (662, 'Trosocna faktura 66', 10, 'TROSOCNA FAKTURA', 'D', 'N', '+', 'V', '1', '2', 'D', 'N', 'N', 'D', 'TROS66', '2200'),
    (663, 'Faktura po grupi 66', 10, 'FAKTURA PO GRUPI', 'D', 'N', '+', 'V', '1', '2', 'D', 'N', 'N', 'D', 'GRP66', '2200');
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos, Kto_OdDok, Po_Art_Kto) VALUES
    ('KNIZ66', 'TROS66', 1, 10, '66700', 'D', '0 dok-netobezddv', 'N', 'D'),
    ('KNIZ66', 'TROS66', 2, 10, '1300', 'D', '2 dok-ddv', 'N', 'N'),
    ('KNIZ66', 'TROS66', 3, 10, '2200', 'P', '9 fin-iznos', 'D', 'N'),
    ('KNIZ66', 'GRP66', 1, 10, '66700', 'D', '0 dok-netobezddv', 'N', 'D'),
    ('KNIZ66', 'GRP66', 2, 10, '1300', 'D', '2 dok-ddv', 'N', 'N'),
    ('KNIZ66', 'GRP66', 3, 10, '2200', 'P', '9 fin-iznos', 'D', 'N');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok) VALUES
    (66, 662, 1, 'V', '2', '660001', '2200', '2024-08-10', 'Trosok 66', 'N', 118, 18, 15),
    (66, 663, 1, 'V', '2', '000002', '2200', '2024-08-12', 'Po grupi 66', 'N', 118, 18, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 66, Sifra_dok, 1, 1, Datum_dok, '66021', 'V', 1, 100, 100, 100, 100, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok IN (662, 663);

-- A summary document split over its articles' divisions (Konfig divizspec D: sp_DajDokZbZaAzur's
-- BrDiv, sp_IznPoTarPoDokZbPoDivOdArt): summary invoice 66/667/5 (group ZBDIV66) gathers the
-- notes 667/6 (2 of 66011, division 661) and 667/7 (1 of 66012, division 662) at 100, 18% VAT;
-- the summary posts its total and VAT (rules of rate 15, as 665 above), each note its goods on
-- 66770, kept by division.
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint, DetalDiv) VALUES ('66770', 'Prihodi po divizii 66', '760', 'D');
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Sif_GrDok, KoeKto, Dali_Accru) VALUES
    (667, 'Zbirna faktura po divizii 66', 10, 'ZBIRNA FAKTURA', 'D', 'N', '+', 'I', '1', '1', 'D', 'N', 'N', 'D', 'ZBDIV66', '66120', 'D');
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos, Kto_OdDok, Po_Art_Kto, POsn) VALUES
    ('KNIZ66', 'ZBDIV66', 1, 10, '66120', 'D', '9 fin-iznos', 'D', 'N', 15),
    ('KNIZ66', 'ZBDIV66', 2, 10, '66230', 'P', '2 dok-ddv', 'N', 'N', 15),
    ('KNIZ66', 'ZBDIV66', 3, 10, '66770', 'P', '0 dok-netobezddv', 'N', 'N', 18);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok) VALUES
    (66, 667, 6, 'I', '1', '000001', '2024-09-03', 'Ispratnica 66/6', 'N', 236, 36, 15),
    (66, 667, 7, 'I', '1', '000001', '2024-09-04', 'Ispratnica 66/7', 'N', 118, 18, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 66, '667', Broj_dok, 1, Datum_dok, CASE Broj_dok WHEN 6 THEN '66011' ELSE '66012' END, 'I', 8 - Broj_dok, 100, 100, 100, 100, 18, '001', 'N', 'N'
FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 667;
INSERT INTO DokrZb (Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Rok_Dosp, Sifra_Kup, Kasa, Kto, Toc200, Danok1, Danok2, Opis)
VALUES (66, 667, 5, '2024-09-05', 15, '000001', 0, '66120', 354, 54, 0, 'Zbirna po divizii 66');
INSERT INTO DokrZbSta (Sifra_OE, Sifra_Dok, Broj_Dok, Rbr, DokrID)
SELECT 66, 667, 5, Broj_dok - 5, DokrID FROM Dokr WHERE Sifra_oe = 66 AND Sifra_dok = 667;
UPDATE Dokr SET DokrZbId = (SELECT DokrZbID FROM DokrZb WHERE Sifra_OE = 66 AND Sifra_Dok = 667 AND Broj_Dok = 5) WHERE Sifra_oe = 66 AND Sifra_dok = 667;
