-- Seed of the warehouse area, part two (issue 22, WHM): packing types (a-tippakuv), ...
-- Packing types (a-tippakuv, BazaTipKatPakuv through sp_PodigniMatic / Sp_BrisiMatic 'TIPKATPAKUV'):
-- a code of up to three characters, its name and the kind of packing (0, 1 or 2). Codes compare
-- without case, as on the server's collation.
CREATE TABLE TipKatPakuv (
    Sifra_KatPak NVARCHAR(3) PRIMARY KEY COLLATE NOCASE, ImeKatPak NVARCHAR(30), Sifra_Pak INT
);
INSERT INTO TipKatPakuv (Sifra_KatPak, ImeKatPak, Sifra_Pak) VALUES ('1', 'Kutija', 2);
CREATE VIEW lkp_TipKatPakuv AS SELECT Sifra_KatPak AS Sifra, ImeKatPak AS Ime, '' AS Ime2 FROM TipKatPakuv;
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
