-- Seed of the warehouse area, part two (WHM): packing types (a-tippakuv), ...
-- Packing types (a-tippakuv, BazaTipKatPakuv through sp_PodigniMatic / Sp_BrisiMatic 'TIPKATPAKUV'):
-- a code of up to three characters, its name and the kind of packing (0, 1 or 2). Codes compare
-- without case, as on the server's collation; the lookup takes them as numbers (the field sends '001').
CREATE TABLE TipKatPakuv (
    Sifra_KatPak NVARCHAR(3) PRIMARY KEY COLLATE NOCASE, ImeKatPak NVARCHAR(30), Sifra_Pak INT
);
INSERT INTO TipKatPakuv (Sifra_KatPak, ImeKatPak, Sifra_Pak) VALUES ('1', 'Kutija', 2);
CREATE VIEW lkp_TipKatPakuv AS SELECT CAST(Sifra_KatPak AS INTEGER) AS Sifra, ImeKatPak AS Ime, '' AS Ime2 FROM TipKatPakuv;
CREATE VIEW Matic_TipKatPakuv AS SELECT *, Sifra_KatPak AS Kluc FROM TipKatPakuv;
CREATE TRIGGER Matic_TipKatPakuv_Brisi INSTEAD OF DELETE ON Matic_TipKatPakuv BEGIN DELETE FROM TipKatPakuv WHERE Sifra_KatPak = OLD.Kluc; END;

-- Operator groups (a-operatori's group list, sp_podigni_sifrovnik 'GrupiOper'): the warehouse keepers.
CREATE TABLE GrupiOper (Sifra_GrOper NVARCHAR(4) PRIMARY KEY COLLATE NOCASE, ImeGrOper NVARCHAR(30));
INSERT INTO GrupiOper (Sifra_GrOper, ImeGrOper) VALUES ('MAG', 'Magacioneri');
CREATE VIEW lkp_GrupiOper AS SELECT Sifra_GrOper AS Sifra, ImeGrOper AS Ime, '' AS Ime2 FROM GrupiOper;

-- Location groups (a-whmlokacgrupi, BazaWhmLokacGrupi): which locations of a unit hold an article
-- group, each with its priority.
CREATE TABLE WhmLokacGrupi (
    Sifra_Oe INT, Sifra_Gr NVARCHAR(6) COLLATE NOCASE, Lokac_ID NVARCHAR(30) COLLATE NOCASE, Prioritet NVARCHAR(30),
    PRIMARY KEY (Sifra_Oe, Sifra_Gr, Lokac_ID)
);

-- The warehouse rights an operator may be given (a-whm_priv_oper lists them all for an operator and
-- a warehouse unit, MaskWHMPrivOper's grid), and the rights given (WHMPrivOper).
CREATE TABLE WHMPrivil (ImePrivilWHM NVARCHAR(40) PRIMARY KEY COLLATE NOCASE);
INSERT INTO WHMPrivil (ImePrivilWHM) VALUES ('PRIEM'), ('IZDAVANJE'), ('PROMENA LOKACIJA');
CREATE TABLE WHMPrivOper (
    Sifra_Oe_WHM INT, Sifra_Oper INT, ImePrivilWHM NVARCHAR(40) COLLATE NOCASE,
    Moze_Vlez NCHAR(1), Opc_Spec1 NVARCHAR(20), Opc_Spec2 NVARCHAR(20),
    PRIMARY KEY (Sifra_Oe_WHM, Sifra_Oper, ImePrivilWHM)
);

-- Barcodes per article packing (a-barpak, BazaABarPak; listed by a-pregl-abarpak): the sugar's
-- box of 10 kg.
CREATE TABLE ABarPak (
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, Nom NVARCHAR(30), Sifra_KatPak NVARCHAR(3) COLLATE NOCASE,
    CenaPak DECIMAL DEFAULT 0, OpisPak NVARCHAR(50), ZaKolic DECIMAL DEFAULT 0, NetoTez DECIMAL DEFAULT 0, BrutoTez DECIMAL DEFAULT 0
);
INSERT INTO ABarPak (Sifra_Art, Nom, Sifra_KatPak, OpisPak, ZaKolic, NetoTez, BrutoTez)
VALUES ('001002', '15310000000026', '1', 'Kutija 10', 10, 10, 10.4);

-- A warehouse unit of its own (41) for the status and location changes (a-magpromstatus,
-- a-magpromlokac, ObrPromStatusWHM), so that the other units' stock stays as their areas seed it:
-- shelf M with locations M-01 and M-02; a receipt 20/1 (1.12.2026) put 30 l of orange juice 002001, lot
-- L-4101 (3 boxes of 10 l), status 1 on M-01, and the change document 860/1 (2.12.2026) moved 10
-- of it to M-02, the picking location (Lokac_Pick), where the critical stock (a-wms-kritzal) looks. A
-- change document (type 860) takes the goods off the old location or status and puts them on the
-- new one; a-mag_promlokstatus shows its items.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (41, 'Magacin WMS', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO WhmSekcija (Sifra_Oe, Solsalix_ID, Solsalix_Ime, Solsalix_BarKod, Solsalix_Aktiven) VALUES (41, 'M', 'Regal M', '2000000000417', 'D');
INSERT INTO WhmLokacija (Sifra_Oe, Lokac_ID, Solsalix_ID, Lokac_Ime, Lokac_BarKod, Lokac_Aktiven, Lokac_Pick) VALUES
    (41, 'M-01', 'M', 'Regal M polica 1', '2100000000415', 'D', 'N'),
    (41, 'M-02', 'M', 'Regal M polica 2', '2100000000422', 'D', 'D');
INSERT INTO KatStatus (Sifra_KatStatus, ImeKatStatus, MozeProdazba, Nivo_Cena) VALUES (3, 'Karantin', 'N', '1');
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok)
VALUES (860, 'Promena status WMS', 10, 'PROMENA NA LOKACIJA / STATUS', 'N', 'N', '+', 'V', '1', '2', 'N', 'N', 'N', 'N', 2);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (41, 20, 1, 'V', '2', 10, 41, '2026-12-01', 'N', 0), (41, 860, 1, 'V', '2', 10, NULL, '2026-12-02', 'N', 0),
       (41, 20, 2, 'V', '2', 10, NULL, '2026-12-03', 'N', 0), (41, 20, 3, 'V', '2', 10, NULL, '2026-12-04', 'N', 0);
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Sifra_KatStatus, Lokacija, RokRed, WHMSys, Sifra_Oe_WHM)
SELECT d.DokrID, m.Rbr, 41, 'V', '002001', m.Kolic, m.Kolic / 10, 'L-4101', '1', m.Lok, '271201', 'D', 41
FROM Dokr d JOIN (SELECT 20 AS Dok, 1 AS Rbr, 30 AS Kolic, 'M-01' AS Lok
                  UNION ALL SELECT 860, 1, -10, 'M-01' UNION ALL SELECT 860, 2, 10, 'M-02') m ON m.Dok = d.Sifra_dok
WHERE d.Sifra_oe = 41 AND d.Broj_dok = 1;
-- The receipt 20/1 is booked (journal 10/41); the receipt 20/2 of 5 kg of flour on M-01 is not,
-- and a-brisenje-dok may delete it.
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Sifra_KatStatus, Lokacija, RokRed, WHMSys, Sifra_Oe_WHM)
SELECT DokrID, 1, 41, 'V', '001001', 5, 0, 'L-4102', '1', 'M-01', '271203', 'D', 41 FROM Dokr WHERE Sifra_oe = 41 AND Sifra_dok = 20 AND Broj_dok = 2;
-- The receipt 20/3 put 4 kg of flour on M-02 in status 1; a-magstatus changes its items' status.
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Sifra_KatStatus, Lokacija, RokRed, WHMSys, Sifra_Oe_WHM)
SELECT DokrID, 1, 41, 'V', '001001', 4, 0, 'L-4103', '1', 'M-02', '271204', 'D', 41 FROM Dokr WHERE Sifra_oe = 41 AND Sifra_dok = 20 AND Broj_dok = 3;

-- Scan lists of warehouse unit 41 (the hand scanners' lists, read by a-anal_scan_lista): input list
-- (type 2) 1 of 1.12.2026 scanned 30 l of juice on M-01 and was taken into the receipt 20/1;
-- input list 2 of 3.12.2026 scanned 6 kg of flour and is not taken into any document yet.
CREATE TABLE ScanLista (
    Sifra_Oe INT, Tip_Lista INT, Broj_Lista INT, Datum_Lista NVARCHAR(10), DokrID INT,
    PRIMARY KEY (Sifra_Oe, Tip_Lista, Broj_Lista)
);
CREATE TABLE ScanListaSta (
    Sifra_Oe INT, Tip_Lista INT, Broj_Lista INT, Rbr INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Kolic DECIMAL(18,4), LotBr NVARCHAR(20), Lokacija NVARCHAR(20)
);
INSERT INTO ScanLista (Sifra_Oe, Tip_Lista, Broj_Lista, Datum_Lista, DokrID)
SELECT 41, 2, 1, '2026-12-01', DokrID FROM Dokr WHERE Sifra_oe = 41 AND Sifra_dok = 20 AND Broj_dok = 1;
INSERT INTO ScanLista (Sifra_Oe, Tip_Lista, Broj_Lista, Datum_Lista, DokrID) VALUES (41, 2, 2, '2026-12-03', NULL);
INSERT INTO ScanListaSta (Sifra_Oe, Tip_Lista, Broj_Lista, Rbr, Sifra_Art, Kolic, LotBr, Lokacija) VALUES
    (41, 2, 1, 1, '002001', 30, 'L-4101', 'M-01'),
    (41, 2, 2, 1, '001001', 6, 'L-4102', 'M-01');
