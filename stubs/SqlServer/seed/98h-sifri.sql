-- The code tables and divisions (SifriTests): one row with code 945 (or its nearest
-- form) in each table whose list a-preg*/a-pod_* shows, so the lists can be checked.
INSERT INTO Patnici (Sifra_Pat, ImePat) VALUES (945, 'Patnik 945');
INSERT INTO Tarifi (Sifra_Tar, ImeTar, ProcOsn) VALUES ('945', 'Tarifa 945', 0);
INSERT INTO Grupi (Sifra_Gr, Ime_Gr) VALUES ('945', 'Grupa 945');
INSERT INTO OrgEd (Sifra_OE, ImeOrg) VALUES (945, 'Edinica 945');
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, ProTar, VoDDV_Knig, VoTrg_Knig, KoeKto, AnalKupDob)
VALUES (945, 'Dokument 945', 945, 'N', 'N', '+', 'I', '1', '1', 'N', 'N', 'DN', 'N', 'N', '1200', 'N');
INSERT INTO TipNal (Sifra_Nal, ImeNal) VALUES (945, 'Nalog 945');
INSERT INTO GrNar (Sifra_GrNar, ImeGrNar) VALUES (945, 'Grupa naracki 945');
INSERT INTO DrgPodel (Sifra_Drg, Ime) VALUES (945, 'Brend 945');
INSERT INTO VidProdObj (Sifra_VPJ, Ime_VPJ) VALUES ('945', 'Vid 945');
INSERT INTO Drugo1 (Sifra_1, Ime_1) VALUES (945, 'Oznaka1 945');
INSERT INTO Drugo3 (Sifra_3, Ime_3) VALUES (945, 'Oznaka3 945');
INSERT INTO Drugo4 (Sifra_4, Ime_4) VALUES (945, 'Oznaka4 945');
INSERT INTO Drugo5 (Sifra_5, Ime_5) VALUES (945, 'Oznaka5 945');
INSERT INTO Drugo6 (Sifra_6, Ime_6) VALUES (945, 'Oznaka6 945');
INSERT INTO Drugo7 (Sifra_7, Ime_7) VALUES (945, 'Oznaka7 945');
INSERT INTO KDrugo1 (Sifra_1K, Ime_1K) VALUES (945, 'KOznaka1 945');
INSERT INTO KDrugo2 (Sifra_2K, Ime_2K) VALUES (945, 'KOznaka2 945');
INSERT INTO KDrugo3 (Sifra_3K, Ime_3K) VALUES (945, 'KOznaka3 945');
INSERT INTO KDrugo4 (Sifra_4K, Ime_4K) VALUES (945, 'KOznaka4 945');
INSERT INTO KDrugo5 (Sifra_5K, Ime_5K) VALUES (945, 'KOznaka5 945');
INSERT INTO KDrugo6 (Sifra_6K, Ime_6K) VALUES (945, 'KOznaka6 945');
INSERT INTO KDrugo7 (Sifra_7K, Ime_7K) VALUES (945, 'KOznaka7 945');
-- Price formulas (a-formuladef, BazaFormulaDef): the columns its Smesti reads, read and deleted
-- through Matic_FormulaDef.
CREATE TABLE FormulaDef (Sifra_Formula NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, Ime_Formula NVARCHAR(50), Formula1 NVARCHAR(500), DaliZaok NVARCHAR(1), BrDecimali INT DEFAULT 0);
CREATE VIEW Matic_FormulaDef AS SELECT *, Sifra_Formula AS Kluc FROM FormulaDef;
CREATE TRIGGER Matic_FormulaDef_Brisi INSTEAD OF DELETE ON Matic_FormulaDef BEGIN DELETE FROM FormulaDef WHERE Sifra_Formula = OLD.Kluc; END;
-- The lists of accounts and of the hierarchy (a-pregkto, a-pregkathier).
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('9450', 'Konto 9450', '945');
INSERT INTO KatHier (Sifra_KHier, Ime_KHier) VALUES ('945', 'Hierarhija 945');
INSERT INTO KatHier (Sifra_KHier, Ime_KHier, Sifra_KHier_Hier) VALUES ('9451', 'Hierarhija 9451', '945');
-- A group of org units holding unit 945 (a-pr_gr_orged) and a CRR code (a-pregcrrkodovi).
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GR945', 'Grupa edinici 945', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR945', 945);
INSERT INTO CRRKodovi (Sifra_Crr, ImeCrr, Tip_Crr, Nivo_Crr) VALUES ('945', 'Crr kod 945', 'T9', 'N9');
-- Sub-areas of articles (a-podoblast, BazaPodOblast; Grupi.Sifra_PodOblast names one) under the
-- areas (Oblast, seed 93), and their lookup view for the key field and the groups' combo box.
CREATE TABLE PodOblast (Sifra_PodOblast NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, Ime_PodOblast NVARCHAR(100), Sifra_Oblast INT);
CREATE VIEW lkp_PodOblast AS SELECT Sifra_PodOblast AS Sifra, Ime_PodOblast AS Ime, '' AS Ime2 FROM PodOblast;
-- Shop layouts and their units (a-layout, a-layoutunit; OrgEd.Sifra_LayOut names a layout), with
-- their lookup views for the key fields.
CREATE TABLE LayOut (Sifra_LayOut INT PRIMARY KEY, Ime_Layout NVARCHAR(50), ParamLayout1 NVARCHAR(50), ParamLayout2 NVARCHAR(50));
CREATE VIEW lkp_LayOut AS SELECT Sifra_LayOut AS Sifra, Ime_Layout AS Ime, '' AS Ime2 FROM LayOut;
CREATE TABLE LayOutUnit (Sifra_LayOutUnit INT PRIMARY KEY, Ime_LayoutUnit NVARCHAR(50), ParamLayoutUnit1 NVARCHAR(50), ParamLayoutUnit2 NVARCHAR(50));
CREATE VIEW lkp_LayOutUnit AS SELECT Sifra_LayOutUnit AS Sifra, Ime_LayoutUnit AS Ime, '' AS Ime2 FROM LayOutUnit;
