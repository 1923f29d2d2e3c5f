-- Seed of the warehouse area (WHM): the sections (Solsalix) and the storage locations of
-- a warehouse unit, kept on a-sekkonf / a-lokkonf (MaskWhmSekcii, MaskWhmLokacii and their detail
-- editors MaskWhmSekcija, MaskWhmLokacija) and listed by a-prsekmag / a-prlokacmag. IDs compare
-- without case, as on the server's collation.
CREATE TABLE WhmSekcija (
    Sifra_Oe INT, Solsalix_ID NVARCHAR(15) COLLATE NOCASE, Solsalix_Ime NVARCHAR(40),
    Solsalix_BarKod NVARCHAR(30), Solsalix_Opis NVARCHAR(100), Solsalix_Aktiven NCHAR(1),
    Sect_X_Max, Sect_X_Min, Sect_Y_Max, Sect_Y_Min, Sect_Z_Max, Sect_Z_Min, Sect_W_Max, Sect_W_Min,
    PRIMARY KEY (Sifra_Oe, Solsalix_ID)
);
CREATE TABLE WhmLokacija (
    Sifra_Oe INT, Lokac_ID NVARCHAR(30) COLLATE NOCASE, Solsalix_ID NVARCHAR(15) COLLATE NOCASE,
    Lokac_Ime NVARCHAR(40), Lokac_BarKod NVARCHAR(30), Lokac_Opis NVARCHAR(100), Lokac_Aktiven NCHAR(1),
    Lokac_X, Lokac_Y, Lokac_Z, Lokac_W, Lokac_DaliPovekeArt NCHAR(1), Lokac_DaliPovekeLot NCHAR(1),
    Lokac_Pick NCHAR(1),
    PRIMARY KEY (Sifra_Oe, Lokac_ID)
);
-- The location lookup (a location field of the stock screens, SP_lkpSleden_WhmLokacija): a code
-- the same in several units is listed once.
CREATE VIEW lkp_WhmLokacija AS
    SELECT Lokac_ID AS Sifra, MIN(Lokac_Ime) AS Ime, '' AS Ime2 FROM WhmLokacija GROUP BY Lokac_ID;
-- The Centrala's shelves A (with its first location) and B.
INSERT INTO WhmSekcija (Sifra_Oe, Solsalix_ID, Solsalix_Ime, Solsalix_BarKod, Solsalix_Aktiven) VALUES
    (1, 'A', 'Regal A', '2000000000011', 'D'),
    (1, 'B', 'Regal B', '2000000000028', 'D');
INSERT INTO WhmLokacija (Sifra_Oe, Lokac_ID, Solsalix_ID, Lokac_Ime, Lokac_BarKod, Lokac_Aktiven)
VALUES (1, 'A-01', 'A', 'Regal A polica 1', '2100000000019', 'D');
INSERT INTO WhmLokacija (Sifra_Oe, Lokac_ID, Solsalix_ID, Lokac_Ime, Lokac_BarKod, Lokac_Aktiven)
VALUES (1, 'A-02', 'A', 'Regal A polica 2', '2100000000026', 'D');

-- Where the goods of two documents of 40-analizi lie (a-magstavr's warehouse items, MagStavr of
-- 70-uredi): the receipt 20/1 put its 100 kg of sugar 001002, lot L-2611, 60 on A-01 and 40 on
-- A-02; the invoice 10/1 took its 20 kg from A-01. The stock by location (a-mag_sost) sums them.
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Lokacija, RokRed, WHMSys, Sifra_Oe_WHM)
SELECT d.DokrID, m.Rbr, 1, d.VlIzl, '001002', m.Kolic, m.Paketi, 'L-2611', m.Lok, '271101', 'D', 1
FROM Dokr d JOIN (SELECT 20 AS Dok, 1 AS Rbr, 60 AS Kolic, 6 AS Paketi, 'A-01' AS Lok
                  UNION ALL SELECT 20, 2, 40, 4, 'A-02'
                  UNION ALL SELECT 10, 1, 20, 2, 'A-01') m ON m.Dok = d.Sifra_dok
WHERE d.Sifra_oe = 1 AND d.Broj_dok = 1 AND d.Sifra_dok IN (10, 20) AND d.Datum_dok IN ('2026-11-10', '2026-12-05');

-- Statuses of the goods in the warehouse (a-katstatus, BazaKatStatus through the shared
-- sp_PodigniMatic / SP_BrisiMatic): whether goods of the status may be sold, and at which price
-- level. A warehouse item names its status in MagStavr.Sifra_KatStatus.
CREATE TABLE KatStatus (
    Sifra_KatStatus INT PRIMARY KEY, ImeKatStatus NVARCHAR(30), MozeProdazba NCHAR(1), Nivo_Cena NVARCHAR(5)
);
INSERT INTO KatStatus (Sifra_KatStatus, ImeKatStatus, MozeProdazba, Nivo_Cena) VALUES (1, 'Ispravno', 'D', '1');
CREATE VIEW lkp_KatStatus AS SELECT Sifra_KatStatus AS Sifra, ImeKatStatus AS Ime, '' AS Ime2 FROM KatStatus;
CREATE VIEW Matic_KatStatus AS SELECT *, Sifra_KatStatus AS Kluc FROM KatStatus;
CREATE TRIGGER Matic_KatStatus_Brisi INSTEAD OF DELETE ON Matic_KatStatus BEGIN DELETE FROM KatStatus WHERE Sifra_KatStatus = OLD.Kluc; END;

-- Unit 2's flour 001001 in the warehouse: the October import receipt 20/1 of 40-analizi put its 50
-- on location U-01 (lot L-2610), the invoice 10/1 took 20 from there. The WMS count (a-popis-whm,
-- ObrPopisWHM) levels such balances to zero with a warehouse document of type 861.
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Lokacija, RokRed, WHMSys, Sifra_Oe_WHM)
SELECT d.DokrID, 1, 2, d.VlIzl, '001001', CASE WHEN d.Sifra_dok = 20 THEN 50 ELSE 20 END, 0, 'L-2610', 'U-01', '271001', 'D', 2
FROM Dokr d WHERE d.Sifra_oe = 2 AND d.Broj_dok = 1 AND d.Sifra_dok IN (10, 20) AND d.KojaVal = '978';
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok)
VALUES (861, 'Izramnuvanje WMS', 10, 'IZRAMNUVANJE', 'N', 'N', '+', 'V', '1', '2', 'N', 'N', 'N', 'N', 2);

-- The location editor (MaskWhmLokacija) stores a barcode other than the location's ID, as the
-- locations above have.
UPDATE Konfig SET wms_dozv_razl_id_bar = 'D';
