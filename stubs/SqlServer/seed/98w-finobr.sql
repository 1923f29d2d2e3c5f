-- Stand-in seed for the finance processing (FinObrTests), all in unit 61.
-- The average purchase price of a group of units (ObrFinRazl in mode G, a-upr-grupa: Konfig
-- moze_grp_pros D lets the screen stay open; SP_NajdiFinRazl_Grupa): group PROS61 holds unit 61,
-- which received 10 kg of 001002 at 40 and 10 at 60 in March 2024 and sent out 10 at 40, so at the
-- group's average of 50 the goods sent out cost 100 more.
UPDATE Konfig SET moze_grp_pros = 'D';
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (61, 'Finansiska obrabotka', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('PROS61', 'Prosek 61', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('PROS61', 61);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (61, 20, 1, 'V', '2', 10, 1, '2024-03-02', 'N', 0), (61, 20, 2, 'V', '2', 10, 1, '2024-03-05', 'N', 0),
       (61, 10, 1, 'I', '1', 10, 1, '2024-03-10', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT DokrID, 61, Sifra_dok, Broj_dok, 1, Datum_dok, '001002', VlIzl, 10, CASE Broj_dok WHEN 2 THEN 60 ELSE 40 END,
       CASE Broj_dok WHEN 2 THEN 60 ELSE 40 END, CASE Broj_dok WHEN 2 THEN 60 ELSE 40 END, CASE Broj_dok WHEN 2 THEN 60 ELSE 40 END, 5, '002', 0, 'N'
FROM Dokr WHERE Sifra_oe = 61;

-- The exchange differences of the ledger's own foreign-currency postings (ObrKursniRazl with
-- "samo sint", a-kursnirazl: sp_KursniRazlikiGLK): journal 10/61 of 2024 holds unit 61's debt of
-- 100 EUR on account 61200 booked at 61.3 (6130); at the 61.5 of the exchange list it is worth 6150.
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('61200', 'Devizni obvrski 61', '612');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (10, 61, '2024-12-31');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, Dev_Dolzi, Dev_Pobaruva, Kurs, KojaVal, OdKade, RbrNalog, Opis)
VALUES (10, 61, '2024-12-31', '2024-12-31', 61, '61200', 0, 6130, 0, 100, 61.3, '978', 'A', 1, 'Devizna obvrska 61');

-- Automatic accounting by the articles' accounts (obrKniz, a-azurdok with Konfig daliavtkont D):
-- group KNIZ61 (unit 61) posts its receipts (document group PRIEM) with the goods' value without
-- tax on the account each article's account maps to under the rule's goods
-- account 61600 (Po_Art_Kto D, AvtKontArtMap), the
-- input VAT on 1300 and the supplier's total on the document's account. Receipt 20/3 of unit 61,
-- not yet posted: 5 of 61001 (food, 61660) at 100 and 10 of 61002 (drinks, 61670) at 20, 18% VAT.
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('61600', 'Stoki 61', '616'), ('61660', 'Stoki 61 - prehrana', '616'), ('61670', 'Stoki 61 - pijalaci', '616'),
    ('61661', 'Zaliha 61 - prehrana', '616'), ('61671', 'Zaliha 61 - pijalaci', '616');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Kto_Anal) VALUES
    ('61001', 'Brasno 61', 'kg', '001', '000001', 'M', 'D', 'D', 1, 100, 100, 120, 140, 140, 120, '61660'),
    ('61002', 'Voda 61', 'l', '001', '000002', 'M', 'D', 'D', 1, 20, 20, 25, 30, 30, 25, '61670');
INSERT INTO AvtKontArtMap (Kto_Anal_OdAvtKont, Kto_Anal_Art, Kto_Anal_Kniz) VALUES ('61600', '61660', '61661'), ('61600', '61670', '61671');
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('KNIZ61', 'Knizenje 61', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('KNIZ61', 61);
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos, Kto_OdDok, Po_Art_Kto) VALUES
    ('KNIZ61', 'PRIEM', 1, 10, '61600', 'D', '0 dok-netobezddv', 'N', 'D'),
    ('KNIZ61', 'PRIEM', 2, 10, '1300', 'D', '2 dok-ddv', 'N', 'N'),
    ('KNIZ61', 'PRIEM', 3, 10, '2200', 'P', '9 fin-iznos', 'D', 'N');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (61, 20, 3, 'V', '2', '000002', '2200', '2024-06-10', 'Priem po artikli 61', 'N', 826, 126, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 61, '20', 3, 1, '2024-06-10', '61001', 'V', 5, 100, 100, 100, 100, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 61 AND Sifra_dok = 20 AND Broj_dok = 3
UNION ALL
SELECT DokrID, 61, '20', 3, 2, '2024-06-10', '61002', 'V', 10, 20, 20, 20, 20, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 61 AND Sifra_dok = 20 AND Broj_dok = 3;

-- Automatic accounting of an import calculation (document type 132, document group UVOZ) with its
-- excise: calculation 61/132/1 of July 2024 brings 10 of 61001 at 20 EUR (61.5) from supplier
-- 610001 (its invoice, 12300, on 61210 in ANFINDOK under the calculation; the calculation's own
-- material document names no client, so it makes no financial document of its own), with transport of 1000
-- and excise of 300 (DevKalk) in the goods' purchase price of 1360. Group KNIZ61 posts the goods at
-- purchase price on 6600, the supplier's invoice (fin-devkalk), the transport (dk-prevoz) and the
-- excise (dk-akciza) owed (the type's account KoeKto: the suppliers' 2200). The program marks the
-- calculation posted in DevKalk.VoGlk.
ALTER TABLE DevKalk ADD COLUMN VoGlk;
UPDATE TipDok SET Sif_GrDok = 'UVOZ', KoeKto = '2200' WHERE Sifra_dok = 132;
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('610001', 'Dobavuvac 61', 'Ulica 61', 'Wien', '', '', 'D');
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('61210', 'Dobavuvaci vo stranstvo 61', '612'), ('61220', 'Obvrski za prevoz 61', '612'),
    ('61470', 'Obvrski za akcizi 61', '614');
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos) VALUES
    ('KNIZ61', 'UVOZ', 1, 10, '6600', 'D', 'A mag-nab'), ('KNIZ61', 'UVOZ', 2, 10, '61210', 'P', 'B fin-devkalk'),
    ('KNIZ61', 'UVOZ', 3, 10, '61220', 'P', 'G dk-prevoz'), ('KNIZ61', 'UVOZ', 4, 10, '61470', 'P', 'U dk-akciza');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (61, 132, 1, 'V', '2', '61210', '2024-07-01', 'Uvoz 61', 'N', 13600, 0, 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 61, '132', 1, 1, '2024-07-01', '61001', 'V', 10, 1360, 1360, 1360, 1360, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 61 AND Sifra_dok = 132 AND Broj_dok = 1;
INSERT INTO DevKalk (Sifra_oe, Sifra_Dok, Broj_kalk, Datum_dok, ECD, Opis, KojaVal, Kurs, Broj_dok, Prevoz, Akciza)
VALUES (61, 132, 1, '2024-07-01', 'ECD-61', 'Uvoz 61', '978', 61.5, 1, 1000, 300);
INSERT INTO DevStavk (Sifra_oe, Sifra_Dok, Broj_kalk, Sifra_Art, Kolic, DevCena, Uces, PTar, POsn, NabCena)
VALUES (61, 132, 1, '61001', 10, 20, 0, '001', 18, 1360);
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Dev_Pobaruva, KojaVal, Datum_Dok, Broj_Kalk, Sifra_DokDK, Opis)
VALUES (61, 802, 1, 'INV-61', '61210', '2', '610001', 0, 12300, 200, '978', '2024-07-01', 1, '132', 'Faktura za uvoz 61');

-- Automatic accounting by divisions (Konfig dalidivizii D: each posting takes its document's
-- division): unit 61's receipt 20/4 of division 61, 2 of 61001 at 100 with 18% VAT, posted by the
-- rules of group KNIZ61 as receipt 20/3 above; receipt 20/6 names no division.
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (61, 'Divizija 61');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok, Sifra_Div)
VALUES (61, 20, 4, 'V', '2', '000002', '2200', '2024-06-20', 'Priem na divizija 61', 'N', 236, 36, 15, 61);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 61, '20', 4, 1, '2024-06-20', '61001', 'V', 2, 100, 100, 100, 100, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 61 AND Sifra_dok = 20 AND Broj_dok = 4;

-- Automatic accounting by cost centres (Konfig divizspec T: the postings on an account kept by
-- cost centre, the rule's Anal SoTrosok D, take their document's division and cost centre, Dokr Sifra_TrosM,
-- into GstAnDiv): unit 61's receipt 20/5 of division 61 and cost centre 61, 3 of 61001 at 100 with
-- 18% VAT; the goods' rule account 61600 is kept by cost centre.
ALTER TABLE Dokr ADD COLUMN Sifra_TrosM INT;
INSERT INTO TrosokMesto (Sifra_TrosM, ImeTrosM, Sifra_OE) VALUES (61, 'Magacin 61', 61);
UPDATE Anal SET SoTrosok = 'D' WHERE Kto_Anal = '61600';
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok, Sifra_Div, Sifra_TrosM)
VALUES (61, 20, 5, 'V', '2', '000002', '2200', '2024-06-25', 'Priem za mesto na trosok 61', 'N', 354, 54, 15, 61, 61);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 61, '20', 5, 1, '2024-06-25', '61001', 'V', 3, 100, 100, 100, 100, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 61 AND Sifra_dok = 20 AND Broj_dok = 5;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (61, 20, 6, 'V', '2', '000002', '2200', '2024-06-28', 'Priem bez divizija', 'N', 118, 18, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 61, '20', 6, 1, '2024-06-28', '61001', 'V', 1, 100, 100, 100, 100, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 61 AND Sifra_dok = 20 AND Broj_dok = 6;
-- Receipt 20/7 of division 61 with no cost centre of its own: the cost centre comes from the
-- a-konfazurtros rule for unit 61's receipts (sp_NajdiKonfAzurTros).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok, Sifra_Div)
VALUES (61, 20, 7, 'V', '2', '000002', '2200', '2024-06-29', 'Priem za mesto na trosok od konfiguracija', 'N', 236, 36, 15, 61);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 61, '20', 7, 1, '2024-06-29', '61001', 'V', 2, 100, 100, 100, 100, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 61 AND Sifra_dok = 20 AND Broj_dok = 7;
