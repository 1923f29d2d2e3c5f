-- Seed of costing (the a-pog-knig submenu's cost screens and a-mpresm-nabcen). Codes of
-- its own: operation 000038, parcel (cost centre) 38, crop (division) 38, cost types 38 to 40,
-- production line 38, unit 38 with its articles 0038xx, work order 38/1 and journal 38/1.

-- Workplaces (TugaSifra "RabMesta" of a-normpresmtros) and the lookup of the kinds of machines
-- (MasinaVid is 91-planiranje.sql's table).
CREATE TABLE RabMesta (Sif_RabMesto INT PRIMARY KEY, ImeRabMesto NVARCHAR(40));
INSERT INTO RabMesta VALUES (1, 'Traktorist');
CREATE VIEW lkp_RabMesta AS SELECT Sif_RabMesto AS Sifra, ImeRabMesto AS Ime, '' AS Ime2 FROM RabMesta;
CREATE VIEW lkp_MasinaVid AS SELECT Sifra_MasVid AS Sifra, ImeMasVid AS Ime, '' AS Ime2 FROM MasinaVid;

-- Sowing (operation 000038, sub-operation 1) and the cost norms of a-normpresmtros (BazaNormPresmTros:
-- operation, sub-operation, kind of machine, workplace, conditions, kind of fitted machine; a price
-- an hour and a price for the quantity done). A tractor (kind 1) sowing in conditions 1 is paid 900
-- a hectare.
INSERT INTO Operac VALUES ('000038', 'Seidba', '000001');
INSERT INTO PodOperac VALUES (38, 1, 'Seidba psenica');
CREATE TABLE NormPresmTros (
    Sif_Oper INT, Sif_PodOper INT, Sifra_MasVid INT, Sif_RabMesto INT, Uslovi NVARCHAR(1), Sifra_MasVidPrikl INT,
    CenaPoCas DECIMAL(18,4), CenaIzvrsenaKolic DECIMAL(18,4)
);
INSERT INTO NormPresmTros VALUES (38, 1, 1, 1, '1', 0, 0, 900);

-- Parcel 38 (a cost centre of unit 1, 100 ha) and wheat (division 38, the cost carrier). The plan of
-- the work by parcel (a-pog-plan-tros, a-plan_tros_mest: PlanTrosM, by year, parcel, crop and
-- harvest): in 2026 the first harvest sowed 80 ha of wheat for 400 t.
INSERT INTO TrosokMesto (Sifra_TrosM, ImeTrosM, Sifra_OE, Kapacitet, EdMera, Vid, Navodnuvanje) VALUES (38, 'Parcela 38', 1, 100, 'ha', 1, '1');
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (38, 'Psenica');
CREATE TABLE PlanTrosM (
    Godina INT, Sifra_TrosM INT, Sifra_Div INT, RbrZetva INT, KolicKapac DECIMAL(18,4), KolicPrinos DECIMAL(18,4), Zabeleska NVARCHAR(100)
);
INSERT INTO PlanTrosM VALUES (2026, 38, 38, 1, 80, 400, 'Prva zetva');

-- Kinds of cost 38 (electricity, by kWh), 39 (labour, by hour) and 40 (water, by m3) with their
-- prices from a date (a-vnes-cen-tros-mest, TrosVCeni), and the costs of bread line 1 (a-def-tros-vid,
-- ArtTrosVid: a norm of the cost for so many of the product, its variable part): 0.5 kWh and 0.02
-- hours a loaf. Line 38 of unit 38 has no costs yet.
INSERT INTO TrosokVid (Sifra_TrosV, ImeTrosV, Tip) VALUES (38, 'Struja', 'V'), (39, 'Rabotna raka', 'F'), (40, 'Voda', 'V');
CREATE TABLE TrosVCeni (Sifra_TrosV INT, Vazi_Od DATETIME, Cena DECIMAL(18,4));
INSERT INTO TrosVCeni VALUES (38, '2026-01-01 00:00:00', 8), (39, '2026-01-01 00:00:00', 250), (40, '2026-01-01 00:00:00', 30);
INSERT INTO Linii VALUES (38, 'Linija 38', 38);
CREATE TABLE ArtTrosVid (
    Sifra_Linija NVARCHAR(15) COLLATE NOCASE, Sifra_TrosV INT, Normativ DECIMAL(18,4), Za_EdMera INT, Za_Kolku DECIMAL(18,4), VarDel DECIMAL(18,4)
);
INSERT INTO ArtTrosVid VALUES ('1', 38, 0.5, 1, 1, 100), ('1', 39, 2, 1, 100, 0);

-- The cost price of finished products by work order (a-presm-nabcen-gp, a-pregnabcen-gp): unit 38's
-- order 38/1 for 100 loaves of its own bread 003801 took 40 kg of its flour 003811 at 38.5 and 2 kg of
-- its sugar 003812 at 45 (requisition 38/50/1, 1630) and received the 100 loaves (receipt 38/60/1,
-- not yet priced). Articles of their own keep the other articles' cards as they are.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, MKProiz, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('003801', 'Leb 38', 'kom', '002', '000001', 'M', 'G', 'D', 'D', 1, 0, 0, 0, 0, 0, 0),
    ('003811', 'Brasno 38', 'kg', '002', '000001', 'M', 'S', 'D', 'D', 1, 38.5, 38.5, 38.5, 38.5, 38.5, 38.5),
    ('003812', 'Secer 38', 'kg', '002', '000001', 'M', 'S', 'D', 'D', 1, 45, 45, 45, 45, 45, 45);
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (38, 'Pekara 38', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan, Sifra_Linija)
VALUES (38, 1, '2027-02-01 00:00:00', '2027-02-01 00:00:00', '2027-02-02 00:00:00', 'Leb 38', '', 38, '2027-02-02 00:00:00',
    'N', 'N', 0, 0, 0, 0, 0, 0, 0, '1');
INSERT INTO StaRabNal (RabNalID, Sifra_Art, Kolic, Cena, KontrSer, Kolic_Repro, Proizv_EdVreme, Potros_EdVreme, Sir_Hilz, Opis_StaRab,
    Proc_Proiz_Od_Repro, Proc_Skart_Plan, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Ozn_Dekl, Alt_Kolic)
SELECT RabNalID, '003801', 100, 0, '', 0, 0, 0, 0, '', 0, 0, 0, 0, 0, '', 0 FROM RabNal WHERE Sifra_oeRab = 38 AND Broj_RabN = 1;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (38, 50, 1, 'I', '1', 10, 0, '2027-02-01', 'N', 0), (38, 60, 1, 'V', '2', 10, 0, '2027-02-02', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, v.RBr, d.Datum_dok, v.Art, d.VlIzl, v.Kolic, v.Cena, v.Cena, v.Cena, v.Cena, 5, '002', 0, 'N'
FROM Dokr d, (SELECT 50 AS Dok, 1 AS RBr, '003811' AS Art, 40 AS Kolic, 38.5 AS Cena UNION ALL SELECT 50, 2, '003812', 2, 45
    UNION ALL SELECT 60, 1, '003801', 100, 0) v
WHERE d.Sifra_oe = 38 AND d.Broj_dok = 1 AND d.Sifra_dok = v.Dok;
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav)
SELECT d.DokrID, r.RabNalID, 38, d.Datum_dok, CASE d.Sifra_dok WHEN 50 THEN 'T' ELSE 'P' END FROM Dokr d, RabNal r
WHERE d.Sifra_oe = 38 AND d.Sifra_dok IN (50, 60) AND d.Broj_dok = 1 AND r.Sifra_oeRab = 38 AND r.Broj_RabN = 1;

-- Costs booked by kind (a-sintet-vrst-tros): a posting of the journal is spread over divisions, cost
-- centres and kinds of cost (GstAnDiv, BazaTenokGstAnDiv). Unit 38's March 2027 costs of parcel 38's
-- wheat, account 4138 (journal 38/1): electricity 300 and labour 700, less 100 of labour returned.
CREATE TABLE GstAnDiv (
    GStID INT, AnID INT, Sifra_Div INT, Dolzi DECIMAL(18,2) DEFAULT 0, Pobaruva DECIMAL(18,2) DEFAULT 0,
    Sifra_TrosM INT, Sifra_TrosV INT, Sifra_4Tros INT
);
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('4138', 'Trosoci na parceli', '413'), ('4139', 'Raspredeleni trosoci', '413');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, OdKade, Sts_Kniz, KolkuVrski, RbrNalog, Opis) VALUES
    (38, 1, '2027-03-31', '2027-03-31', 38, '4138', 1000, 0, 'S', 'N', 0, 1, 'Parcela 38'),
    (38, 1, '2027-03-31', '2027-03-31', 38, '4138', 0, 100, 'S', 'N', 0, 2, 'Parcela 38'),
    (38, 1, '2027-03-31', '2027-03-31', 38, '4139', 0, 900, 'S', 'N', 0, 3, 'Parcela 38');
INSERT INTO GstAnDiv (GStID, Sifra_Div, Dolzi, Pobaruva, Sifra_TrosM, Sifra_TrosV)
SELECT g.GStID, 38, v.Dolzi, v.Pobaruva, 38, v.TrosV FROM GStav g,
    (SELECT 1 AS Rbr, 38 AS TrosV, 300 AS Dolzi, 0 AS Pobaruva UNION ALL SELECT 1, 39, 700, 0 UNION ALL SELECT 2, 39, 0, 100) v
WHERE g.Sifra_Nal = 38 AND g.Broj_Nal = 1 AND g.Sifra_OE = 38 AND g.RbrNalog = v.Rbr;
