-- Rows only the other report screens' tests need (IzvDrugiOpcTests), unit 89: articles 89xxxx (in
-- the subgroup 000001 of seed 10, whose list other tests read whole), clients 0089xx.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (89, 'Magacin 89', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, TipKup) VALUES
    ('008901', 'Dobavuvac 89', 'Ulica 89', 'Skopje', '', '4030000008901', 'D', '1', NULL),
    ('008902', 'Market 89', 'Ulica 89a', 'Skopje', '', '4030000008902', 'D', '1', 'MAR');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Nom, kto) VALUES
    ('890001', 'Oriz 89 1kg', 'kg', '002', '000001', 'M', 'D', 'D', 1, 60, 60, 80, 95, 95, 80, '5310000890015', '008901'),
    ('890002', 'Grav 89 1kg', 'kg', '002', '000001', 'M', 'D', 'D', 1, 90, 90, 120, 140, 140, 120, '5310000890022', '008901');

-- a-mag_sost (IzvWHM.SostPoLot): the receipt 20/1 of 1.3.2027 put 40 kg of rice in lot L-8901 on
-- location M-89 and 12 kg of beans in lot L-8902, two pallets (SSCC) of 6 kg each; the issue 10/1 of
-- 5.3.2027 to the market 008902 took 15 kg of the rice.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok) VALUES
    (89, 20, 1, 'V', '2', '008901', '2027-03-01'), (89, 10, 1, 'I', '1', '008902', '2027-03-05');
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Sifra_KatStatus, Lokacija, RokRed, SSCC_Oznaka, WHMSys, Sifra_Oe_WHM)
SELECT d.DokrID, m.Rbr, 89, d.VlIzl, m.Art, m.Kolic, m.Pak, m.Lot, '1', 'M-89', m.Rok, m.SSCC, 'D', 89
FROM Dokr d JOIN (SELECT 20 AS Dok, 1 AS Rbr, '890001' AS Art, 40 AS Kolic, 4 AS Pak, 'L-8901' AS Lot, '280301' AS Rok, NULL AS SSCC
                  UNION ALL SELECT 20, 2, '890002', 6, 1, 'L-8902', '280601', '389000000000000011'
                  UNION ALL SELECT 20, 3, '890002', 6, 1, 'L-8902', '280601', '389000000000000028'
                  UNION ALL SELECT 10, 1, '890001', 15, 1.5, 'L-8901', '280301', NULL) m ON m.Dok = d.Sifra_dok
WHERE d.Sifra_oe = 89 AND d.Broj_dok = 1;
-- Their material items (a-mag_sporedba, sp_Sporedba_Magacinsko_Materijalno_WHM): the issue 10/1 was
-- booked for 16 kg of rice, one more than the warehouse took.
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena)
SELECT d.DokrID, 89, d.Sifra_dok, 1, d.Datum_dok, s.Art, d.Sifra_Kup, d.VlIzl, s.Kolic, s.Cena
FROM Dokr d JOIN (SELECT 20 AS Dok, '890001' AS Art, 40 AS Kolic, 60 AS Cena UNION ALL SELECT 20, '890002', 12, 90
                  UNION ALL SELECT 10, '890001', 16, 80) s ON s.Dok = d.Sifra_dok
WHERE d.Sifra_oe = 89 AND d.Broj_dok = 1;

-- a-potr_norm with "Vrednosna specifikacija" (sp_PreglRabNalozi): work order 89/1 of 10.4.2027 made
-- 20 rice pies (890010, 0.5 kg of rice each by its bill of material), received with 60/2; the
-- requisition 50/2 issued 11 kg of rice at the purchase price 60 (document price 80). The same
-- order is a service order for a-servis_rn_kartica "Specifikacija" (sp_Specif_RabNal_Servis) and
-- a-servis_rn_pregl in a car-service site (sp_Pregl_RabNal_AutoAuto), for client 008901.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, MKProiz, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('890010', 'Pita so oriz 89', 'kom', '002', '000001', 'M', 'G', 'D', 'D', 1, 0, 0, 100, 120, 120, 100);
INSERT INTO Sostav (Sifra_Art, Sifra_Sur, Ima_Kolic, Za_Kolku) VALUES ('890010', '890001', 1, 2);
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Opis, Sifra_Kup, Tip_Operacija, AltSerBr1) VALUES
    (89, 1, '2027-04-10 00:00:00', 'Piti so oriz', '008901', 'S', 'SK-8901-AB');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok) VALUES
    (89, 50, 2, 'I', '1', '2027-04-10'), (89, 60, 2, 'V', '2', '2027-04-11');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, NabCena)
SELECT DokrID, 89, Sifra_dok, 2, Datum_dok, CASE Sifra_dok WHEN 50 THEN '890001' ELSE '890010' END, VlIzl,
       CASE Sifra_dok WHEN 50 THEN 11 ELSE 20 END, CASE Sifra_dok WHEN 50 THEN 80 ELSE 100 END,
       CASE Sifra_dok WHEN 50 THEN 80 ELSE 100 END, CASE Sifra_dok WHEN 50 THEN 60 ELSE 0 END
FROM Dokr WHERE Sifra_oe = 89 AND Sifra_dok IN (50, 60) AND Broj_dok = 2;
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav)
SELECT d.DokrID, r.RabNalID, 89, d.Datum_dok, CASE d.Sifra_dok WHEN 50 THEN 'T' ELSE 'P' END FROM Dokr d, RabNal r
WHERE d.Sifra_oe = 89 AND d.Sifra_dok IN (50, 60) AND d.Broj_dok = 2 AND r.Sifra_oeRab = 89 AND r.Broj_RabN = 1;

-- a-prom_sur (sp_Promet_Surovini_GotovProiz): unit 89 is a raw-material store; a-rand (sp_Randeman):
-- the plant 89 (GrOrg, DaliPogon 'D') is unit 89.
UPDATE OrgEd SET TipMag = 'S' WHERE Sifra_OE = 89;
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna, DaliPogon) VALUES ('89', 'Pogon 89', 'D', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('89', 89);

-- a-kart_nalot in the grid (layout sp_Kartica_LotBroevi): the rice of 20/1 and 10/1 is lot L-8901.
UPDATE Stavr SET LotBr = 'L-8901' WHERE Sifra_OE = 89 AND Sifra_Art = '890001' AND Broj_Dok = 1;

-- a-plan_real_period, the "Nedelen" tab (sp_PlanVoPeriod, sp_ProdPoTipKup, sp_ProdTop10): unit 89's
-- plan PLAN89 of March 2027, 62 kg of rice (14 kg a week of 1.3 .. 7.3.2027).
INSERT INTO PlanAz VALUES (89, 'PLAN89', 2027, 'M');
INSERT INTO PlanAzSta (Sifra_OE, ImePlan, Godina, PlanGodMes, Rbr, Sifra_Art, Mesec, Kolic, Vred, Proc, Cena)
VALUES (89, 'PLAN89', 2027, 'M', 1, '890001', 3, 62, 0, 0, 0);

-- The code screens' Pregled lists (sp_list_*, sp_PregledPrivilegii*): one row of each table, 89.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef) VALUES
    ('890020', 'Kombi 89', 'kom', '001', '000001', 'M', 'D', 'D', 1);
INSERT INTO Vozila (Sifra_Art, KomOznaka, BrSasija, BrMotor, GodProiz) VALUES ('890020', 'Kombi 89 L2', 'SAS8900020', 'MOT89', '2026');
INSERT INTO EkvivArt (IdEkviv, Rbr, Sifra_Art, Za_Kolku) VALUES ('E89', 1, '890001', 1), ('E89', 2, '890002', 1);
INSERT INTO FormulaDef (Sifra_Formula, Ime_Formula, Formula1, DaliZaok, BrDecimali) VALUES ('F89', 'Formula 89', 'A*2', 'D', 2);
INSERT INTO KreditStatus VALUES (89, 'Status 89', 'N');
INSERT INTO KreditTipOpomena VALUES (89, 'Opomena 89');
INSERT INTO KreditOpomena (Sifra_oe, Broj_kredit, Broj_Opomena, Datum_Opomena, Tip_Opomena, Kratok_Opis_Opomena, OpisOpomena)
VALUES (89, 1, 1, '2027-03-10 00:00:00', 89, 'Prva opomena 89', '');
INSERT INTO Proekt (Broj_Proekt, ImeProekt) VALUES ('008900', 'Proekt 89');
INSERT INTO Patnici (Sifra_Pat, ImePat) VALUES (89, 'Patnik 89');
INSERT INTO KomintPat (Sifra_Pat, Sifra_Kup, Sifra_Obj) VALUES ('89', '008902', NULL);
INSERT INTO WhmLokacGrupi (Sifra_Oe, Sifra_Gr, Lokac_ID, Prioritet) VALUES (89, '001', 'M-89', '1');
INSERT INTO Privilegii (Sifra_GrKor, Operacija, Gener_Moze, Vnes, Izmena, Brisenje, Pregled) VALUES ('grupa89', 'a-proekt', 'N', 'D', 'N', 'N', 'D');
INSERT INTO PrivOrgTip (Sifra_GrKor, Sifra_Oe, Sifra_Dok, Gener_Moze, Vnes, Izmena, Brisenje, Pregled) VALUES ('grupa89', 89, 10, 'N', 'D', 'N', 'N', 'D');
INSERT INTO RabKalendar (Datum, Sto) VALUES ('2027-03-08', 'N');

-- The price lists' prints (a-sm-cendob, a-sm-cenartprod, a-katart's history of purchase prices):
-- supplier 008901's list "Uslovi 89" (5 % on group 1), its purchase list for rice at 60 less 10 %,
-- and the rice's sales lists: the regular one at 80 (group of units 89 at 78) and the action 89
-- at 72, valid 2026 .. 2030.
INSERT INTO SMCenDob (SMCenDobID, Sifra_Kup, SMCenDob_Ime, Vazi_Od, Vazi_Do, Rok_Plak, TipRedAkc, Aktiven)
VALUES (-89, '008901', 'Uslovi 89', '2026-01-01 00:00:00', '2030-12-31 00:00:00', 30, 'R', 'D');
INSERT INTO SMCenDob_Sta (SMCenDobID, Sifra_Kup, Broj_PresmGrupa, Sifra_Plak, RabatProc1, RabatProc2, RabatProc3, RabatProc4, RabatProc5)
VALUES (-89, '008901', 1, 0, 5, 0, 0, 0, 0);
INSERT INTO SMCenArtNab (SMCenArtNabID, Sifra_Art, SMCenArtNab_Ime, CenaNab, Vazi_Od, Vazi_Do, TipRedAkc, Aktiven, Sifra_Kup, RabatProc1, RabatProc2, RabatProc3, RabatProc4, RabatProc5)
VALUES (-89, '890001', 'Nabavna 89', 60, '2026-01-01 00:00:00', '2030-12-31 00:00:00', 'R', 'D', '008901', 10, 0, 0, 0, 0);
INSERT INTO SmCenArtProd (SmCenArtProdID, Sifra_Art, SmCenArtProd_Ime, CenaProd, Vazi_Od, Vazi_Do, TipRedAkc, SmCenArtProdAktiven, SmCenArtProdGrupenID, OpisCenArtProd) VALUES
    (-89, '890001', 'Redovna 89', 80, '2026-01-01 00:00:00', '2030-12-31 00:00:00', 'R', 'D', NULL, ''),
    (-90, '890001', 'Akcija 89', 72, '2026-01-01 00:00:00', '2030-12-31 00:00:00', 'A', 'D', 89, 'Akcija 89');
INSERT INTO SmCenArtPr_Org (Sifra_Art, SmCenArtProdID, Sif_GrOrg, CenaProdOrg, AktivenOrg, OpisCenArtProdOrg) VALUES ('890001', -89, '89', 78, 'D', '');

-- a-kalk for a document of type 891, which only changes prices (TipDok.SamoNivel, sp_KalkNivelacija):
-- 891/1 of 1.6.2027 raised the 24 kg of rice kept at 80 to 85.
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok, SamoNivel) VALUES
    (891, 'Nivelacija 89', 10, 'NIVELACIJA', 'D', 'N', '+', 'V', '1', '2', 'N', 'N', 'N', 'N', 12, 'D');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok) VALUES (89, 891, 1, 'V', '2', '2027-06-01');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena)
SELECT DokrID, 89, '891', 1, 1, Datum_dok, '890001', 'V', 24, 85, 85, 80 FROM Dokr WHERE Sifra_oe = 89 AND Sifra_dok = 891 AND Broj_dok = 1;

-- How many times a cash-book item and a journal item went to the fiscal printer (IzvFiscPrn:
-- SP_KasStavPecFisc / SP_KasStavPecFiscNV, SP_AnFinPecFiscProveri / SP_AnFinPecFisc_Mark), as
-- Dokr.Pec_Fisc keeps it for documents.
ALTER TABLE KasStav ADD COLUMN Pec_Fisc INT DEFAULT 0;
ALTER TABLE ANFINDOK ADD COLUMN Pec_Fisc INT DEFAULT 0;
