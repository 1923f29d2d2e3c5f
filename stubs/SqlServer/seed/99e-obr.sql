-- Stand-in for SQL Server: seed of the processing screens (ObrOpcTests) in unit 90
-- (seed/90-proizvodstvo.sql's Pogon leb, whose documents are of 2025) from September 2027 on, with its
-- own articles 9000xx and clients 0090xx.

INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('900001', 'Caj 100g', 'kom', '002', '000001', 'M', 'D', 'D', 1, 30, 30, 45, 45, 45, 45),
    ('900002', 'Med 500g', 'kom', '002', '000001', 'M', 'D', 'D', 1, 150, 150, 220, 220, 220, 220),
    ('900009', 'Paket caj i med', 'kom', '002', '000001', 'M', 'D', 'N', 1, 0, 0, 250, 250, 250, 250);
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena) VALUES
    ('009001', 'Kupuvac Obrabotki', 'Ul. 90', 'Skopje', '', 'D', 'D', '1');

-- a-presmakcrabat, option Poedinecno (sp_AkciiPromo_tlk_Zapisi_Poedinecno): promotion AK90 of
-- September 2027 gives tea 4 % and honey 10 % in package 900009; invoice 90/10/1 of 6.9.2027 sold one
-- package (tea and honey) and 3 tea on their own, all still without a discount.
INSERT INTO AkciiPromo (Ozn_Akcija, Opis_Akcija, Aktivna, Datum_Poc, Datum_Kr) VALUES ('AK90', 'Esenska akcija', 'D', '2027-09-01', '2027-09-30');
INSERT INTO AkciiPromoSta (Ozn_Akcija, Sifra_Art_Osnoven, Sifra_Art_Paket, Kolicina, Cena, Rabat) VALUES
    ('AK90', '900001', '900009', 1, 40, 4),
    ('AK90', '900002', '900009', 1, 210, 10);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (90, 10, 1, 'I', '1', '009001', '2027-09-06', 'N', 1, 385, 'Prodazba so akcija');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena, Sifra_Art_Paket, Kolku_Akcii)
SELECT d.DokrID, 90, '10', 1, s.RBr, d.Datum_dok, s.Art, '009001', 'I', s.Kolic, s.Cena, s.Cena, s.Cena, 30, 5, '002', 0, 'N', s.Paket, s.Paketi
FROM Dokr d JOIN (SELECT 1 AS RBr, '900001' AS Art, 1 AS Kolic, 40 AS Cena, '900009' AS Paket, 1 AS Paketi
    UNION ALL SELECT 2, '900002', 1, 210, '900009', 1
    UNION ALL SELECT 3, '900001', 3, 45, NULL, NULL) s
WHERE d.Sifra_oe = 90 AND d.Sifra_dok = 10 AND d.Broj_dok = 1;

-- a-genpop with a count value (sp_VlezKol): receipt 90/20/1 of 2.9.2027 brought 20 tea and 5 honey;
-- the count 90 of 30.9.2027 (articles with items) has no sheets yet.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (90, 20, 1, 'V', '2', '009001', '2027-09-02', 'N', 1, 1350, 'Priem caj i med');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 90, '20', 1, s.RBr, d.Datum_dok, s.Art, '009001', 'V', s.Kolic, s.Cena, s.Cena, s.Cena, s.Cena, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS RBr, '900001' AS Art, 20 AS Kolic, 30 AS Cena UNION ALL SELECT 2, '900002', 5, 150) s
WHERE d.Sifra_oe = 90 AND d.Sifra_dok = 20 AND d.Broj_dok = 1;
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Broj_dok_k, Broj_dok_v)
VALUES (90, 90, '2027-09-30', 'Popis Obrabotki', 'N', 'N', 'N', 0, 0);

-- a-prom-artsif (SP_promeni_sifra_artikal, sp_ZacuvajPromKatSifra): salt 900020, received on 5.10.2027
-- (90/20/2), takes a new code.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('900020', 'Sol 1kg', 'kom', '002', '000001', 'M', 'D', 'D', 1, 20, 20, 30, 30, 30, 30);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (90, 20, 2, 'V', '2', '009001', '2027-10-05', 'N', 1, 200, 'Priem sol');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT DokrID, 90, '20', 2, 1, Datum_dok, '900020', '009001', 'V', 10, 20, 20, 20, 20, 5, '002', 0, 'N' FROM Dokr WHERE Sifra_oe = 90 AND Sifra_dok = 20 AND Broj_dok = 2;

-- a-promcen with a purchase price, the agreed price tied to unit 90 and price changes limited by subgroup
-- (sp_PostaviNabCKat, sp_PostaviDogC, sp_Kor_PromCena, rk_Podatoci_Za_Prenos_EdenArt): apple juice 900030
-- (subgroup 000002) and oil 900031 (subgroup 000001).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('900030', 'Sok jabolko 1l', 'kom', '002', '000002', 'M', 'D', 'D', 1, 40, 40, 60, 60, 60, 60),
    ('900031', 'Maslo 1l', 'kom', '002', '000001', 'M', 'D', 'D', 1, 80, 80, 110, 110, 110, 110);

-- a-obrzbpri with the price from the fat (Konfig PresmOtkSamoSoMasl 'D', sp_DajDokZaDokrVoZbirni): client
-- 009001 delivered 100 l of raw milk (004001) at 30 on 10.10.2027 (intake 90/88/1) with 3.5 % fat.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (90, 88, 1, 'V', '2', 10, 0, '009001', '2027-10-10', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 90, 88, 1, 1, d.Datum_dok, '004001', '009001', 'V', 100, 30, 30, 30, 30, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 90 AND d.Sifra_dok = 88 AND d.Broj_dok = 1;
INSERT INTO MerenjaZaArt (Sifra_Kup, Datum, Sifra_Art, Vrednost, Proteini) VALUES ('009001', '2027-10-10', '004001', 3.5, 3.2);

-- a-raskn-promet for a cafe's turnover and one issue per bill (Konfig Dokr_100_Po_Smetki 'K' / 'D':
-- sp_RaskPrometKaf, sp_RaskProm_1_za_1): unit 90 sells by norms (group OBR90); a sandwich 900040 takes
-- 0.1 ham 900041 and 1 bread 900042. Cafe bills (type 97): 90/97/1 of 3.11.2027 2 sandwiches, 90/97/2
-- of the same day 1 sandwich and 3 apple juices 900030 (no norm); 90/97/3 of 4.11.2027 2 sandwiches and
-- 90/97/4 of that day 1.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna, GotovPro, Edinstvena) VALUES ('OBR90', 'Obrabotki bife', 'D', 'D', 'N');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('OBR90', 90);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('900040', 'Sendvic', 'kom', '002', '000001', 'M', 'D', 'N', 1, 0, 0, 90, 90, 90, 90),
    ('900041', 'Sunka', 'kg', '002', '000001', 'M', 'D', 'D', 1, 500, 500, 600, 600, 600, 600),
    ('900042', 'Leb', 'kom', '002', '000001', 'M', 'D', 'D', 1, 25, 25, 30, 30, 30, 30);
INSERT INTO GSostav (Sif_GrOrg, Sifra_Art, Sifra_Sur, Reden, Kolicina, Za_Kolku) VALUES ('OBR90', '900040', '900041', 1, 0.1, 1), ('OBR90', '900040', '900042', 2, 1, 1);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (90, 97, 1, 'I', '1', 10, 0, '2027-11-03', 'N', 0), (90, 97, 2, 'I', '1', 10, 0, '2027-11-03', 'N', 0),
       (90, 97, 3, 'I', '1', 10, 0, '2027-11-04', 'N', 0), (90, 97, 4, 'I', '1', 10, 0, '2027-11-04', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 90, 97, d.Broj_dok, i.RBr, d.Datum_dok, i.Art, 'I', i.Kolic, i.Cena, i.Cena, i.Cena, i.Cena, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS Br, 1 AS RBr, '900040' AS Art, 2 AS Kolic, 90 AS Cena UNION ALL SELECT 2, 1, '900040', 1, 90
                  UNION ALL SELECT 2, 2, '900030', 3, 60 UNION ALL SELECT 3, 1, '900040', 2, 90 UNION ALL SELECT 4, 1, '900040', 1, 90) i ON i.Br = d.Broj_dok
WHERE d.Sifra_oe = 90 AND d.Sifra_dok = 97;

-- a-vnes_finodb with the rate from the client (Konfig DaliKomSpecRabat 'D'), two discounts per client
-- (SpecFormaPecSpecRabatKomint 'D') and a big and a small discount by days (OdobrDenaMalRabat):
-- client 009001 has 2 % ordinary and 6 % special discount; its invoices of unit 90 on 1200, each 1180
-- (180 VAT) due in 30 days and paid in full: F-901 of 1.9.2027 paid on 5.9., F-902 of 10.9. paid on 15.9.,
-- F-903 of 10.9. paid on 25.9.
UPDATE Komint SET Uces = 2, Spec_Rabat = 6 WHERE Sifra_Kup = '009001';
-- Unit 90 gives the highest discount for payment within 10 days.
UPDATE OrgEd SET DenaMaxRabPlak = 10 WHERE Sifra_OE = 90;
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Danok1, Opis) VALUES
    (90, 801, 901, 'F-901', 40, 90, '2027-09-01', '1200', '1', '009001', 1180, 0, '2027-09-01', 30, 180, 'Faktura 901'),
    (90, 803, 901, '', 40, 90, '2027-09-01', '1200', '1', '009001', 0, 1180, '2027-09-05', 0, 0, 'Uplata po F-901'),
    (90, 801, 902, 'F-902', 40, 90, '2027-09-01', '1200', '1', '009001', 1180, 0, '2027-09-10', 30, 180, 'Faktura 902'),
    (90, 803, 902, '', 40, 90, '2027-09-01', '1200', '1', '009001', 0, 1180, '2027-09-15', 0, 0, 'Uplata po F-902'),
    (90, 801, 903, 'F-903', 40, 90, '2027-09-01', '1200', '1', '009001', 1180, 0, '2027-09-10', 30, 180, 'Faktura 903'),
    (90, 803, 903, '', 40, 90, '2027-09-01', '1200', '1', '009001', 0, 1180, '2027-09-25', 0, 0, 'Uplata po F-903');
INSERT INTO Zatv (AnId1, AnId2, Iznos, Iznos_Dev)
SELECT u.AnID, f.AnID, 1180, 1180 FROM ANFINDOK f JOIN ANFINDOK u ON u.Sifra_OE = 90 AND u.Sifra_Dok = 803 AND u.Broj_Dok = f.Broj_Dok
WHERE f.Sifra_OE = 90 AND f.Sifra_Dok = 801 AND f.Broj_Dok IN (901, 902, 903);

-- a-otvkniz with Konfig daliavtkont 'D' (sp_UpdGStavOtvKniz, sp_PodigniFAvtVrski_AnID): the receipts
-- 90/20/4 (10 oil at 10, 18 VAT, from 009001) and 90/20/5 (5 oil, 50) of 1.12.2027 were posted
-- automatically into journal 10/901: the goods' summary posting on 6600 holds 100 + 50, the VAT on 1300
-- receipt 4's 18, and the supplier's 118 on 2200 belongs to receipt 4's financial document (Odnadvor F).
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (10, 901, '2027-12-01');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (90, 20, 4, 'V', '2', '009001', 10, 901, '2027-12-01', 'N', 1, 118, 'Priem maslo'),
       (90, 20, 5, 'V', '2', '009001', 10, 901, '2027-12-01', 'N', 1, 59, 'Priem maslo 2');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT DokrID, 90, '20', Broj_dok, 1, Datum_dok, '900031', '009001', 'V', CASE Broj_dok WHEN 4 THEN 10 ELSE 5 END, 10, 10, 10, 10, 18, '002', 0, 'N'
FROM Dokr WHERE Sifra_oe = 90 AND Sifra_dok = 20 AND Broj_dok IN (4, 5);
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Danok1, Opis, Odnadvor)
VALUES (90, 20, 4, '4', 10, 901, '2027-12-01', '2200', '2', '009001', 0, 118, '2027-12-01', 15, 18, 'Priem maslo', 'F');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, OdKade, Sts_Kniz, KolkuVrski, RbrNalog, Opis) VALUES
    (10, 901, '2027-12-01', '2027-12-01', 90, '6600', 150, 0, 'V', 'N', 2, 1, 'Obrabotki stoka'),
    (10, 901, '2027-12-01', '2027-12-01', 90, '1300', 18, 0, 'V', 'N', 1, 2, 'Obrabotki DDV'),
    (10, 901, '2027-12-01', '2027-12-01', 90, '2200', 0, 118, 'V', 'N', 1, 3, 'Obrabotki dobavuvac');
INSERT INTO AvtVrski (GStID, AnID, DokrID, RbrNalog, Dolzi, Pobaruva)
SELECT g.GStID, NULL, d.DokrID, g.RbrNalog, CASE WHEN d.Broj_dok = 4 THEN 100 ELSE 50 END, 0
FROM GStav g JOIN Dokr d ON d.Sifra_oe = 90 AND d.Sifra_dok = 20 AND d.Broj_dok IN (4, 5) WHERE g.Opis = 'Obrabotki stoka'
UNION ALL SELECT g.GStID, NULL, d.DokrID, g.RbrNalog, 18, 0
FROM GStav g JOIN Dokr d ON d.Sifra_oe = 90 AND d.Sifra_dok = 20 AND d.Broj_dok = 4 WHERE g.Opis = 'Obrabotki DDV'
UNION ALL SELECT g.GStID, a.AnID, NULL, g.RbrNalog, 0, 118
FROM GStav g JOIN ANFINDOK a ON a.Sifra_OE = 90 AND a.Sifra_Dok = 20 AND a.Broj_Dok = 4 WHERE g.Opis = 'Obrabotki dobavuvac';

-- a-azurdok with Konfig daliavtkont 'D' and the postings on the accounts of Konfig Pos_Kto_Grupa taking
-- the articles' group as suffix (Pos_Kto_Grupa_Dali 'D', sp_Odredi_Kto_Grupa): group KNIZ90 posts unit
-- 90's receipts (PRIEM) with the goods on 6600, the VAT on 1300 and the supplier's total on 2200.
-- Receipt 90/20/6 of 2.12.2027: 10 oil 900031 (group 001) at 10, 18 % VAT, from 009001.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('KNIZ90', 'Knizenje 90', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('KNIZ90', 90);
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('6600001', 'Stoki grupa 001', '660');
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos, Kto_OdDok, Po_Art_Kto) VALUES
    ('KNIZ90', 'PRIEM', 1, 10, '6600', 'D', 'dok-netobezddv', 'N', 'N'),
    ('KNIZ90', 'PRIEM', 2, 10, '1300', 'D', 'dok-ddv', 'N', 'N'),
    ('KNIZ90', 'PRIEM', 3, 10, '2200', 'P', 'fin-iznos', 'D', 'N');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (90, 20, 6, 'V', '2', '009001', '2200', '2027-12-02', 'Priem maslo 3', 'N', 118, 18, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena, DanMagCena)
SELECT DokrID, 90, '20', 6, 1, Datum_dok, '900031', '009001', 'V', 10, 10, 10, 10, 10, 18, '002', 0, 'N', 'N' FROM Dokr WHERE Sifra_oe = 90 AND Sifra_dok = 20 AND Broj_dok = 6;

-- The document screens' import (a-matdok with Konfig Import_Dok 'D', the "Importiraj" button; ObrImpTxtKalk:
-- sp_import_imali_Ext, sp_podigni_importDef, sp_import_vrednosti): import "nargen" reads the first sheet
-- of an Excel file from its second row (the first is a heading) until the first row without an article
-- code: A article code, B quantity, C price, D discount %; its command gives the rows read back to the
-- screen as the items' article, quantity, price and discount.
INSERT INTO ImportDef (ImeImp, Sheet, Rbr, NaslovLinii_Skokni, PrazniLinii_E_Kraj, Pole_Neprazno, VratiSoKomanda)
VALUES ('nargen', '1', 1, 1, 1, 'Sifra_Art',
        'SELECT Pole1C AS Sifra_Art, Pole2N AS Kolic, Pole3N AS Cena, Pole4N AS RabatProc FROM ImportVrednosti WHERE TokenStamp = %1 AND DaliUspeh = ''D'' ORDER BY RbrZapis');
INSERT INTO ImportDefPole (ImeImp, Sheet, Rbr, ImePole, RbrPole, TipPole, FormatDec) VALUES
    ('nargen', '1', 1, 'Sifra_Art', 1, 'C', NULL),
    ('nargen', '1', 2, 'Kolic', 2, 'N', 'T'),
    ('nargen', '1', 3, 'Cena', 3, 'N', 'T'),
    ('nargen', '1', 4, 'RabatProc', 4, 'N', 'T');

-- a-rpopis with Konfig daliboivel 'D' (stock by colour and size: sp_Citaj_ZalihaPelveLin): the count 91
-- of 1.12.2027 (the counted articles only) found 14 l of oil 900031, which receipts 90/20/4 and 5 of that
-- day brought 15 of (receipt 6 of 2.12. comes later); the items keep no colour or size.
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Broj_dok_k, Broj_dok_v)
VALUES (91, 90, '2027-12-01', 'Popis maslo', 'N', 'N', 'N', 0, 0);
INSERT INTO LPopis (IDPopis, Broj, Rbr, Sifra_art, Popis, Sifra_Boja, Sifra_Velic) VALUES (91, 1, 1, '900031', 14, '', '');
