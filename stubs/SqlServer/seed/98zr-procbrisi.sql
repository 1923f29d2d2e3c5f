-- Deletes and changes of tables whose save the stand-in had, unit 81: one code of each
-- code table that ProcBrisiTests deletes in its screen (operation 82, sub-operation 81/1 of operation 81,
-- process 81, layout 81 and layout unit 81, journal 81/1 of journal type 81), client 810002 given
-- to salesman 81 (a-komint deletes it, a-komintpat then lists none), the automatic accounting rules
-- of units' group GR81 for document group PR81 (a-avtkont), and supplier 810001's intake receipt
-- 81/88/1 of 15.6.2027 put into the collective purchase note 81/2/1 (a-obrzbpri frees it).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (81, 'Edinica 81', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Operac (Sif_Oper, ImeOper, Sif_OperGr) VALUES ('000081', 'Operacija 81', NULL), ('000082', 'Operacija 82', NULL);
INSERT INTO PodOperac (Sif_Oper, Sif_PodOper, ImePodOper) VALUES (81, 1, 'Podoperacija 81');
INSERT INTO ProizProces (Sifra_PProces, Ime_PProces) VALUES (81, 'Proces 81');
INSERT INTO LayOut (Sifra_LayOut, Ime_Layout, ParamLayout1, ParamLayout2) VALUES (81, 'Raspored 81', '', '');
INSERT INTO LayOutUnit (Sifra_LayOutUnit, Ime_LayoutUnit, ParamLayoutUnit1, ParamLayoutUnit2) VALUES (81, 'Edinica 81', '', '');
INSERT INTO TipNal (Sifra_Nal, ImeNal, Knizi, SvojNal) VALUES (81, 'Nalog 81', 'D', 'N');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (81, 1, '2021-06-01');

INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES
    ('810001', 'Dobavuvac 81', 'Ulica 81', 'Skopje', '', '', 'D'), ('810002', 'Komintent 81', 'Ulica 81', 'Skopje', '', '', 'D');
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (81, 'Patnik 81', 'D');
INSERT INTO KomintPat (Sifra_Pat, Sifra_Kup, Sifra_Obj) VALUES ('81', '810002', NULL);

INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GR81', 'Grupa 81', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR81', 81);
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos, Plus_Minus, Kto_OdDok) VALUES
    ('GR81', 'PR81', 0, 10, '6600', 'D', '0 dok-netobezddv', '+', 'N'),
    ('GR81', 'PR81', 1, 10, '2200', 'P', '9 fin-iznos', '+', 'D');

INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (81, 2, 1, 'V', '2', 10, 0, '810001', '2027-06-15', 'N', 0),
       (81, 88, 1, 'V', '2', 10, 0, '810001', '2027-06-15', 'N', 0);
UPDATE Dokr SET DokrZbId = (SELECT z.DokrID FROM Dokr z WHERE z.Sifra_oe = 81 AND z.Sifra_dok = 2 AND z.Broj_dok = 1)
WHERE Sifra_oe = 81 AND Sifra_dok = 88 AND Broj_dok = 1;
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, '004001', d.Sifra_Kup, 'V', 40, 30, 30, 30, 30, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 81 AND d.Sifra_dok IN (2, 88) AND d.Broj_dok = 1;
