-- Production norms, milk purchase and packaging records (NormativiTests).
-- Purchase price lists of milk (a-cenovnikotkup, a-preglcenovnikotkup): per article and start
-- date, one row per fat level (Vrednost1) with its price, and per protein level (Vrednost2) with
-- Cena2. Stored: raw milk 004001 from 01.12.2026, fat 3.5 at 30 and 4.0 at 33, protein 3.0 at 2.
CREATE TABLE CenovnikOtkup (
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, Vazi_Od DATE, Vrednost1 DECIMAL(18,4), Cena DECIMAL(18,4),
    Vrednost2 DECIMAL(18,4), Cena2 DECIMAL(18,4), DanCena NVARCHAR(1)
);
INSERT INTO CenovnikOtkup VALUES ('004001', '2026-12-01', 3.5, 30, 3.0, 2, 'N'), ('004001', '2026-12-01', 4.0, 33, 0, 0, 'N');

-- Milk purchase of October 2024 (a-pregl-merenja_za_art, a-pregmlek, a-pec_presm_otkup,
-- a-otkbeleska): supplier 000980 brought raw milk 004001 to the purchase unit 983 on 06.10.2024
-- (intake receipt 983/88/1, 120 l, fat 3.9) and 20.10.2024 (983/88/2, 80 l, fat 4.1), at 31 a
-- litre; both are in the collective purchase note 983/2/1 of 20.10.2024 (200 l, 5 % flat rate).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad) VALUES (983, 'Otkup Normativ', 'G', 'M', 'N', 'N', 'Kumanovo');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('000980', 'Kooperant Petrov', 'Selo 1', 'Kumanovo', '', '', 'D');
INSERT INTO MerenjaZaArt VALUES ('000980', '2024-10-06', '004001', 3.9, 3.3), ('000980', '2024-10-20', '004001', 4.1, 3.4);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (983, 2, 1, 'V', '2', 10, 0, '000980', '2024-10-20', 'N', 0),
       (983, 88, 1, 'V', '2', 10, 0, '000980', '2024-10-06', 'N', 0),
       (983, 88, 2, 'V', '2', 10, 0, '000980', '2024-10-20', 'N', 0);
UPDATE Dokr SET DokrZbId = (SELECT z.DokrID FROM Dokr z WHERE z.Sifra_oe = 983 AND z.Sifra_dok = 2 AND z.Broj_dok = 1)
WHERE Sifra_oe = 983 AND Sifra_dok = 88;
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, '004001', d.Sifra_Kup, 'V',
    CASE WHEN d.Sifra_dok = 2 THEN 200 WHEN d.Broj_dok = 1 THEN 120 ELSE 80 END, 31, 31, 31, 31, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 983;

-- Catering norms (a-gsostav, a-gotovsurovorg, a-pregl_norm_gorged): the group of units KAF980
-- (cafes; GotovPro: its units sell by norms; Edinstvena: one price list, a-cengrorg1) holds the
-- cafe 980, whose materials come from the bar store 981. The norm of pogaca 009803 in KAF980: 0.4
-- flour 009804 and 0.02 yeast 009805 for 1.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna, GotovPro, Edinstvena) VALUES ('KAF980', 'Kafeani', 'D', 'D', 'D');
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (980, 'Kafe bar Centar', 'M', 'M', 'D', 'N', 'Skopje'), (981, 'Sank magacin', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('KAF980', 980);
CREATE TABLE GSostav (Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Sifra_Sur NVARCHAR(20) COLLATE NOCASE,
    Reden INT DEFAULT 0, Kolicina DECIMAL(18,4) DEFAULT 0, Za_Kolku DECIMAL(18,4) DEFAULT 1);
INSERT INTO GSostav VALUES ('KAF980', '009803', '009804', 1, 0.4, 1), ('KAF980', '009803', '009805', 2, 0.02, 1);
CREATE TABLE GotovSurovOrg (Sifra_OE_Got INT, Sifra_OE_Sur INT, Reden INT DEFAULT 0);
INSERT INTO GotovSurovOrg VALUES (980, 981, 1);
-- Espresso 009801, made of ground coffee 009802, is sold in the cafes at 60 (CenGrOrg) and has no
-- norm there yet (a-art_beznorm); the pogaca 009803 (its bill of material, Sostav: 0.4 flour 009804
-- and 0.02 yeast 009805 for 1) is sold there at 40.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, MKProiz, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('009801', 'Espreso', 'kom', '002', '000001', 'M', 'G', 'D', 'N', 1, 0, 0, 60, 60, 60, 60),
    ('009802', 'Kafe mleeno', 'kg', '002', '000001', 'M', 'S', 'D', 'D', 1, 900, 900, 900, 900, 900, 900),
    ('009803', 'Pogaca', 'kom', '002', '000001', 'M', 'G', 'D', 'D', 1, 0, 20, 20, 20, 20, 20),
    ('009804', 'Brasno T-500', 'kg', '002', '000001', 'M', 'S', 'D', 'D', 1, 38.5, 38.5, 38.5, 38.5, 38.5, 38.5),
    ('009805', 'Kvasec', 'kg', '002', '000001', 'M', 'S', 'D', 'D', 1, 45, 45, 45, 45, 45, 45);
INSERT INTO Sostav (Sifra_Art, Sifra_Sur, Ima_Kolic, Cena, VkCena, VodeckiArtikal, KolicZbir, FiraProc, Za_Kolku, Sifra_Formula) VALUES
    ('009803', '009804', 0.4, 38.5, 16.3, 'N', 'N', 0, 1, NULL), ('009803', '009805', 0.02, 45, 16.3, 'N', 'N', 0, 1, NULL);
INSERT INTO CenGrOrg (Sifra_Art, Sif_GrOrg, Cena, Dozv, CenaR, Ispraten) VALUES ('009803', 'KAF980', 40, 'D', 0, ''), ('009801', 'KAF980', 60, 'D', 0, '');
-- The cafe's bills (type 97, broken down by norms into issues of materials of type 98,
-- a-raskn-norm): 980/97/980 of 15.10.2024: 10 pogaca 009803 at 40 and 20 espresso 009801 at 60
-- (a-nerask_stavki: the espresso has no norm, so its item cannot be broken down into materials);
-- 980/97/981 of 16.10.2024: 5 pogaca; 980/97/982 of 17.10.2024: 3 pogaca (the day's turnover,
-- a-raskn-norm-prom); 980/97/983 of 18.10.2024: 4 pogaca (a-raskn-promet). DokRaskn ties a bill to
-- the issues made of it.
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok,
    Zaokr_Suma_Dok, MozeRasknKaf, Sifra_Dok_Raskn, Sifra_Dok_RasknNeg) VALUES
    (97, 'Smetka kafe', 10, 'SMETKA', 'D', 'N', '+', 'I', '1', '1', 'N', 'N', 'D', 'D', 2, 'D', '98', '98'),
    (98, 'Rasknizuvanje po normativ', 10, 'RASKNIZUVANJE', 'D', 'N', '+', 'I', '1', '1', 'N', 'N', 'N', 'N', 2, 'N', NULL, NULL);
CREATE TABLE DokRaskn (DokrID_Orig INT, DokrID_Rezul INT);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (980, 97, 980, 'I', '1', 10, 0, '2024-10-15', 'N', 0), (980, 97, 981, 'I', '1', 10, 0, '2024-10-16', 'N', 0),
       (980, 97, 982, 'I', '1', 10, 0, '2024-10-17', 'N', 0), (980, 97, 983, 'I', '1', 10, 0, '2024-10-18', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, i.RBr, d.Datum_dok, i.Art, d.VlIzl, i.Kolic, i.Cena, i.Cena, i.Cena, i.Cena, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 980 AS Br, 1 AS RBr, '009803' AS Art, 10 AS Kolic, 40 AS Cena UNION ALL SELECT 980, 2, '009801', 20, 60
                  UNION ALL SELECT 981, 1, '009803', 5, 40 UNION ALL SELECT 982, 1, '009803', 3, 40
                  UNION ALL SELECT 983, 1, '009803', 4, 40) i ON i.Br = d.Broj_dok
WHERE d.Sifra_oe = 980 AND d.Sifra_dok = 97;
-- Packaging put on the market (a-mes_evid_pak, a-god_evid_pak): each espresso 009801 goes out in a
-- paper cup of 0.01 kg (material 1, Karton).
INSERT INTO KatSpecPakuv (Sifra_Art, Opis_Komp, Tezina, Sifra_TipMat, Vid_Pakuv, Datum) VALUES ('009801', 'Casa hartiena', 0.01, 1, '1', '2024-01-01');

-- Production against norms (a-pvopo_rabnal, a-potr_norm, a-kalo_razl, a-ceni_otst): the bakery
-- 982's work order 982/1 of 20.10.2024 for 105 pogacas 009803 at 20 (closed 21.10.2024; 5
-- were lost in the making); the requisition 982/50/1 issued
-- 42 flour 009804 at 38.5 and 2 yeast 009805 at 45 to it, and the receipt 982/60/1 took in the 100
-- pogacas at 20. By the pogaca's bill of material (0.4 flour, 0.02 yeast) 40 flour and 2 yeast were due.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad) VALUES (982, 'Pekara Normativ', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Zatv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan)
VALUES (982, 1, '2024-10-20 00:00:00', '2024-10-21 00:00:00', '2024-10-20 00:00:00', '2024-10-21 00:00:00', 'Leb za 21.10', '', 982,
    '2024-10-21 00:00:00', 'N', 'N', 0, 0, 0, 0, 0, 0, 0);
INSERT INTO StaRabNal (RabNalID, Sifra_Art, Kolic, Cena, KontrSer, Kolic_Repro, Proizv_EdVreme, Potros_EdVreme, Sir_Hilz, Opis_StaRab,
    Proc_Proiz_Od_Repro, Proc_Skart_Plan, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Ozn_Dekl, Alt_Kolic)
SELECT RabNalID, '009803', 105, 20, '', 0, 0, 0, 0, '', 0, 0, 0, 0, 0, '', 0 FROM RabNal WHERE Sifra_oeRab = 982 AND Broj_RabN = 1;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (982, 50, 1, 'I', '1', 10, 0, '2024-10-20', 'N', 0), (982, 60, 1, 'V', '2', 10, 0, '2024-10-21', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, i.RBr, d.Datum_dok, i.Art, d.VlIzl, i.Kolic, i.Cena, i.Cena, i.Cena, i.Cena, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 50 AS Dok, 1 AS RBr, '009804' AS Art, 42 AS Kolic, 38.5 AS Cena UNION ALL SELECT 50, 2, '009805', 2, 45
                  UNION ALL SELECT 60, 1, '009803', 100, 20) i ON i.Dok = d.Sifra_dok
WHERE d.Sifra_oe = 982 AND d.Broj_dok = 1;
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav)
SELECT d.DokrID, r.RabNalID, 982, d.Datum_dok, CASE d.Sifra_dok WHEN 50 THEN 'T' ELSE 'P' END FROM Dokr d, RabNal r
WHERE d.Sifra_oe = 982 AND d.Broj_dok = 1 AND r.Sifra_oeRab = 982 AND r.Broj_RabN = 1;
-- Fixed costs of production (a-pregl_sema_fixtros, a-pregl_fixtros): scheme 98 charges each unit
-- made with 0.3 of electricity 008001 and 0.2 of oven work 008002.
INSERT INTO ProizvTrosFix VALUES ('98', '008001', 0.3, 'N'), ('98', '008002', 0.2, 'N');
-- Requisition by production plan (a-pec_treb_GR): plan GRADSK/1/980 of 20.10.2024 makes 200 loaves
-- of bread 003001 by recipe R1 (60 flour and 2 sugar for 100).
INSERT INTO PlanPro (Sif_GrOrg, Sifra_nar, Broj_Plan, Datum_Plan, Za_Datum_Od, Za_Datum_Do, ZabelPlan)
VALUES ('GRADSK', 1, '980', '2024-10-20 00:00:00', '2024-10-21 00:00:00', '2024-10-21 00:00:00', 'Leb za 21.10');
INSERT INTO PlanProSta (Sif_GrOrg, Sifra_nar, Broj_Plan, Sifra_Art, KontrSer, Rbr, Kolic, Zaliha, GotovSur, Koefic, Presm_Kolic)
VALUES ('GRADSK', 1, '980', '003001', 'R1', 1, 200, 0, 'G', 1, 200);
-- Control of the sales by colour and size (a-kontr_pregl_prom): the shop 984's retail bill
-- 984/100/1 of 15.10.2024 sold a blue XL T-shirt 006001 (lot "006001 SINA:XL") and 2 more whose
-- item carries no colour and size.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad) VALUES (984, 'Prodavnica Normativ', 'M', 'M', 'D', 'N', 'Skopje');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (984, 100, 1, 'I', '1', 10, 0, NULL, '2024-10-15', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena, LotBr)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, v.RBr, d.Datum_dok, '006001', d.Sifra_Kup, 'I', v.Kolic, 300, 300, 200, 200, 18, '002', 0, 'N', v.Lot
FROM Dokr d, (SELECT 1 AS RBr, 1 AS Kolic, '006001 SINA:XL' AS Lot UNION ALL SELECT 2, 2, '') v
WHERE d.Sifra_oe = 984 AND d.Sifra_dok = 100 AND d.Broj_dok = 1;
