-- Rows only the report screens' tests need (IzvMater3OpcTests): unit 97, May 2029,
-- which no other part uses; clients 0097xx, articles 97xxxx, documents and orders numbered 97xx.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (97, 'Magacin 97', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Aktiven, Limit_Dolzi) VALUES ('009701', 'Kupuvac 97', 'Ulica 97', 'Skopje', 'D', 5000);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Nabavna, Cena) VALUES
    ('970001', 'Artikl 97', 'kom', '001', '000001', 'M', 'D', 40, 100),
    ('970002', 'Artikl 97 B', 'kom', '001', '000001', 'M', 'D', 20, 50),
    ('970009', 'Gajba 97', 'kom', '001', '000001', 'M', 'D', 10, 10);
INSERT INTO KatAmb (Sifra_Amb, ImeAmb, SodrziArt, VoGAmb, Povratna, DaliPlastika, Tezina_Amb) VALUES ('970009', 'Gajba 97', 10, 0, 'D', 'D', 0.5);
-- Group G97 holds unit 97 (the stock shown beside the orders).
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('G97', 'Grupa 97', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('G97', 97);

-- Receipt 97/20/9701 of 2029-05-02: 30 × 970001 at 40, 10 × 970002 at 20, 4 crates 970009 at 10.
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok) VALUES (9701, 97, 20, 9701, 'V', '2', '2029-05-02');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (9701, 97, '20', 9701, 1, '2029-05-02', '970001', 'V', 30, 40, 40, 40, '001', 18),
    (9701, 97, '20', 9701, 2, '2029-05-02', '970002', 'V', 10, 20, 20, 20, '001', 18),
    (9701, 97, '20', 9701, 3, '2029-05-02', '970009', 'V', 4, 10, 10, 10, '001', 18);

-- Order 97/55/9701 of 2029-05-03 from 009701: 12 × 970001 at 100, 4 × 970002 at 50 (open).
INSERT INTO Naracki (NarID, Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar) VALUES (9701, 97, 55, 9701, '009701', '2029-05-03');
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, POsn) VALUES (9701, 1, '970001', 12, 100, 18), (9701, 2, '970002', 4, 50, 18);

-- a-anal_naracki with Konfig AN_LimitPoDiv D: both articles are of division 97, where 009701 has a
-- limit of 1000 and owes 500 (invoice 97/10/9702 booked in ANFINDOK); with order 9701 (1652 with
-- tax) it is over the limit.
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (97, 'Divizija 97');
UPDATE KatArt SET Sifra_Div = 97 WHERE Sifra_Art IN ('970001', '970002');
INSERT INTO KomLimitDiv (Sifra_Kup, Sifra_Div, Iznos) VALUES ('009701', 97, 1000);
INSERT INTO ANFINDOK (AnID, Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Opis, Sifra_Div) VALUES
    (9702, 97, 10, 9702, '9702', '1200', '1', '009701', 500, 0, '2029-04-20', 'Faktura 9702', '97');

-- a-promart for 009701 with Konfig SaldoDobVoPromArt / Saldo2VoPromArt: 009701 also supplies unit 97
-- (receipt 97/20/9703, 300 on account 2200, of which 100 paid by 97/804/9704).
INSERT INTO ANFINDOK (AnID, Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Opis) VALUES
    (9703, 97, 20, 9703, '9703', '2200', '2', '009701', 0, 300, '2029-05-04', 'Priemnica 9703'),
    (9704, 97, 804, 9704, '9704', '2200', '2', '009701', 100, 0, '2029-05-05', 'Isplata 9704');
-- and sells it 2 pieces of 970001 on invoice 97/10/9705 (a document with the partner for a-promart;
-- printed once on the fiscal printer).
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Toc200, Pec_Fisc) VALUES (9705, 97, 10, 9705, 'I', '1', '009701', '2029-05-06', 236, 1);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (9705, 97, '10', 9705, 1, '2029-05-06', '970001', '009701', 'I', 2, 100, 100, 40, '001', 18);

-- a-promtar for issues, "Podelba 1": 970001 is of division 97 under first division 97.
INSERT INTO DrgPodel1 (Sifra_Drg1, Ime_drg1) VALUES ('97', 'Podelba 97');
INSERT INTO DrgPodel (Sifra_Drg, Ime, Sifra_drg1) VALUES (97, 'Brend 97', '97');
UPDATE KatArt SET sifra_drg = 97 WHERE Sifra_Art = '970001';

-- a-pec_rnal_per (work order for a period), June 2029 in unit 97: issue of materials 97/971/9711
-- (5 kg of flour 970011 at 30), receipt of finished goods 97/972/9712 (20 loaves 970012 at 12) and
-- waste 97/973/9713 (1 loaf).
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok, Dali_Accru) VALUES
    (971, 'Trebovanje 97', 10, 'TREBOVANJE', 'D', 'N', '+', 'I', '3', '3', 'N', 'N', 'N', 'N', 2, 'N'),
    (972, 'Priem gotov proizvod 97', 10, 'PRIEM', 'D', 'N', '+', 'V', '3', '3', 'N', 'N', 'N', 'N', 2, 'N'),
    (973, 'Skart 97', 10, 'SKART', 'D', 'N', '+', 'I', '3', '3', 'N', 'N', 'N', 'N', 2, 'N');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Nabavna, Cena) VALUES
    ('970011', 'Brasno 97', 'kg', '001', '000001', 'M', 'D', 30, 30),
    ('970012', 'Leb 97', 'kom', '001', '000001', 'M', 'D', 12, 12);
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok) VALUES
    (9711, 97, 971, 9711, 'I', '3', '2029-06-04'), (9712, 97, 972, 9712, 'V', '3', '2029-06-04'), (9713, 97, 973, 9713, 'I', '3', '2029-06-05');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (9711, 97, '971', 9711, 1, '2029-06-04', '970011', 'I', 5, 30, 30, 30, '001', 18),
    (9712, 97, '972', 9712, 1, '2029-06-04', '970012', 'V', 20, 12, 12, 12, '001', 18),
    (9713, 97, '973', 9713, 1, '2029-06-05', '970012', 'I', 1, 12, 12, 12, '001', 18);

-- a-plan-rab-po-oper: plan 97/9701 of 2029-05-10, one row: 8 hours and 40 pieces on cost centre 97
-- (a field of unit 97) in division 97 on 2029-05-11.
INSERT INTO TrosokMesto (Sifra_TrosM, ImeTrosM, Sifra_OE, Kapacitet, EdMera, Vid) VALUES (97, 'Pole 97', 97, 10, 'ha', 0);
INSERT INTO PlanRabPoOper (Sifra_OE, Broj_Plan, Datum_Plan, Delov_God) VALUES (97, 9701, '2029-05-10 00:00:00', '2029');
INSERT INTO PlanRabPoOperStav (Sifra_OE, Broj_Plan, RbrPozic, Datum_ZaReal, Sifra_Div, Sifra_TrosM, RabCasoviPlan, KolicinaPlan)
VALUES (97, 9701, 1, '2029-05-11 00:00:00', 97, 97, 8, 40);

-- Serial numbers (Konfig SerBrDali D): the 30 pieces of 970001 received on 9701 carry serial number
-- 97001, and so do the 2 sold on invoice 9705.
UPDATE Stavr SET KontrSer = '97001' WHERE DokrID IN (9701, 9705) AND Sifra_Art = '970001';

-- a-promart "So ser br" (cards), June 2029: invoice 97/10/9706 to 009701 sells 970001 with serial
-- number 97001 again (entered twice) and one piece without a serial number.
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Toc200) VALUES (9706, 97, 10, 9706, 'I', '1', '009701', '2029-06-10', 236);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn, KontrSer) VALUES
    (9706, 97, '10', 9706, 1, '2029-06-10', '970001', '009701', 'I', 1, 100, 100, 40, '001', 18, '97001'),
    (9706, 97, '10', 9706, 2, '2029-06-10', '970001', '009701', 'I', 1, 100, 100, 40, '001', 18, NULL);

-- a-pec_rabnal: work order 97/9701 (bread 970012 for 009701) whose requisition is the issue of flour
-- 97/971/9711 (shift 1); its phase 97 (kneading) recorded 20 loaves on lot L97.
INSERT INTO RabNal (RabNalID, Sifra_oeRab, Broj_RabN, Datum_Otv, Opis, Sifra_Kup, Sifra_Proiz, Pomosen) VALUES
    (9701, 97, 9701, '2029-06-01 00:00:00', 'Leb 97', '009701', '970012', 'N');
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav, Sifra_Smena) VALUES (9711, 9701, 97, '2029-06-04 00:00:00', 'T', 1);
INSERT INTO ProizFazi (Sifra_PFaza, Ime_PFaza, VlIzlEv, DaliSifOE, DaliSifArt, DaliKolic, DaliAltKolic, DaliCena, DaliLotBr, DaliVodecki)
VALUES (97, 'Mesenje 97', 'E', 'D', 'D', 'D', 'N', 'D', 'D', 'N');
INSERT INTO RabNalPPFazi (RabNalID, Sifra_Oe, Sifra_PFaza, RbrFaza, Datum_Dok, Stornirana, Sifra_Art, Kolic, Alt_Kolic, CenaNeto, LotBr, Vodecki, OpisRNPPfaza)
VALUES (9701, 97, 97, 1, '2029-06-04 00:00:00', 'N', '970012', 20, 0, 12, 'L97', 'N', 'Mesenje');
-- Its planned production (StaRabNal): 20 loaves 970012 at 12 from 5 kg of raw material.
INSERT INTO StaRabNal (RabNalID, Sifra_Art, Kolic, Cena, Kolic_Repro, Opis_StaRab, Alt_Kolic) VALUES (9701, '970012', 20, 12, 5, 'Leb', 0);

-- a-ispfakt "Packing list" (Konfig ItiDali D): a piece of 970001 weighs 0.5 kg net, 0.6 kg gross.
UPDATE KatArt SET tezina = 0.5, BTezina = 0.6 WHERE Sifra_Art = '970001';

-- a-ispfakt with Konfig MatDokSoSerBr D: invoice 97/10/9707 of July 2029 sells the truck 970020 to
-- 009701 on the vehicle form (Spec_Forma_Pec V).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Nabavna, Cena) VALUES ('970020', 'Kamion 97', 'kom', '001', '000001', 'M', 'D', 9000, 10000);
INSERT INTO Vozila (Sifra_Art, KomOznaka, BrSasija, BrMotor, GodProiz, Registracija) VALUES ('970020', 'Kamion 97', 'SAS-9707', 'MOT-9707', '2028', 'SK-9707-AA');
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Spec_Forma_Pec) VALUES
    (9707, 97, 10, 9707, 'I', '1', '009701', '2029-07-02', 'N', 1, 11800, 'V');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (9707, 97, '10', 9707, 1, '2029-07-02', '970020', '009701', 'I', 1, 10000, 10000, 9000, '001', 18);
-- Its labour (RabNalIzrab, Konfig zemjod): 3 hours of kneading at 200 an hour on 4 June 2029.
INSERT INTO RabNalIzrab (RabNalID, Sifra_Rab, Datum, Operacija, RabCasovi, CenaCas) VALUES (9701, NULL, '2029-06-04 00:00:00', 'Mesenje', 3, 200);

-- a-vnes-dokr-stocar: livestock document 97/75/9708 of 10 May 2029, a calf T-9701 (40 kg at 250, mother
-- M-97) born on cost centre 97 in division 97.
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, Sifra_Div, DanDokCena, DanMagCena)
VALUES (9708, 97, 75, 9708, 'V', '2', '2029-05-10', '97', 'N', 'N');
INSERT INTO DokrStocar (DokrID, Tip, VlIzl, Sifra_TrosM, Sifra_Div, Rbr, BrMarkica, Broj, Tezina, Cena, Sif_Rasa, BrMarkicaMajka, Datum)
VALUES (9708, 'R', 'V', 97, 97, 1, 'T-9701', 1, 40, 250, 1, 'M-97', '2029-05-10');

-- a-pregl-cenpopodgr with Konfig PodelArtVoCenPoPodgr 1: the client-type group G97 has 7 % (and 2 %
-- more) off the articles of division 97 (Drugo1).
INSERT INTO Gtipkup (TipKup, ImeTipKup) VALUES ('G97', 'Kupuvaci 97');
INSERT INTO Drugo1 (Sifra_1, Ime_1) VALUES (97, 'Oznaka1 97');
INSERT INTO CenPoPodgr (Sifra_Podelba, TipKup, Tip_Podelba, Uces, Uces2) VALUES ('97', 'G97', 'A', 7, 2);
