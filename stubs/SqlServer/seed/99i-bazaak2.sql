-- Stand-in seed of record screens: unit 94's
-- codes (clients 0094xx, articles 94xxxx, types and groups 94x).

-- Unit 94 (seed/94-menadzment.sql) works with subgroup 940001 (group 94) and its client 009401 of
-- client type 94; article 940001 of that subgroup.
INSERT INTO Grupi (Sifra_Gr, Ime_Gr) VALUES ('94', 'Grupa 94');
INSERT INTO Podgrupi (Sifra_Podg, Ime_Podg, Sifra_Gr) VALUES ('940001', 'Podgrupa 94', '94');
INSERT INTO TipKomint (Sifra_Tip, ImeTip, Alt_ImeTip) VALUES ('94', 'Kupuvaci 94', '');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, TipKup) VALUES ('009401', 'Kupuvac 94', 'Ulica 94', 'Skopje', '', '', 'D', '94');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Drugo1)
VALUES ('940001', 'Kafe 94', 'kg', '001', '940001', 'M', 'D', 'D', 1, 50, 60, 60, 70, 70, 60, 94);

-- Prices an item of unit 94 is proposed or shown (MaterijalTests): group of units GR94 (unit 94)
-- sells 940001 at 77 (Konfig cena_grupa_predl D); client type 94 has 4 % (and 1 %) off
-- subgroup 940001 (Konfig rabat_od_podgr D); client 009401 has 6 % off the articles of division 94
-- (Drugo1; Konfig cenkompodgr_spec D, cenkompodgr_kojapodel 1); periodic price list 94 of unit 94
-- has 940001 at 72.50 from 2026 to 2050 (Alt+M).
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GR94', 'Grupa edinici 94', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR94', 94);
INSERT INTO CenGrOrg (Sifra_Art, Sif_GrOrg, Cena, Dozv, CenaR, Ispraten) VALUES ('940001', 'GR94', 77, 'D', 0, '');
INSERT INTO CenPoPodgr (Sifra_Podelba, TipKup, Tip_Podelba, Uces, Uces2) VALUES ('940001', '94', 'P', 4, 1);
INSERT INTO CenPoPodgr (Sifra_Podelba, TipKup, Tip_Podelba, Uces, Uces2) VALUES ('94', '009401', 'A', 6, 0);
INSERT INTO TipPerCenovnik (Sifra_TipC, ImeTipC, Prioritet, TipCen, DanCeni, Zaokr_ZC) VALUES ('94', 'Akcija 94', 1, '1', 'N', '0');
INSERT INTO TipPerCenVaziZa (Sifra_TipC, Sif_GrOrg, Sifra_OE) VALUES ('94', NULL, 94);
INSERT INTO PerCenCeni (Sifra_TipC, Datum_Od, Datum_Do, Sifra_Art, Cena, Sifra_OE, NabCena)
VALUES ('94', '2026-01-01 00:00:00', '2050-12-31 00:00:00', '940001', 72.5, NULL, 0);
INSERT INTO Drugo1 (Sifra_1, Ime_1) VALUES (94, 'Oznaka1 94');

-- Transfers between units (a-matdok, MaterijalTests): type 941 moves goods from unit 94 to its
-- warehouse 941 (a parallel receipt there); unit 94 has 10 of coffee 940001 (receipt 94/20/1),
-- the warehouse is 3 short of it (issue 941/10/1), and it should keep 5 to 20 of it (OptZalPoOe).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad) VALUES (941, 'Magacin 94', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok)
VALUES (941, 'Prenos 94', 10, 'PRENOSNICA', 'D', 'N', '+', 'I', '1', '3', 'N', 'N', 'N', 'D', 12);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (94, 20, 1, 'V', '2', '000002', '2026-12-01', 'Priem kafe 94', 'N', 590, 90, 15),
       (941, 10, 1, 'I', '1', '009401', '2026-12-02', 'Faktura kafe 941', 'N', 212.4, 32.4, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 94, '20', 1, 1, '2026-12-01', '940001', 'V', 10, 50, 50, 50, 50, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 20 AND Broj_dok = 1;
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 941, '10', 1, 1, '2026-12-02', '940001', 'I', 3, 60, 60, 50, 50, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 941 AND Sifra_dok = 10 AND Broj_dok = 1;
INSERT INTO OptZalPoOe (Sifra_Art, Sifra_OE, Dozvoleno, MinZal, MaxZal, OptZal) VALUES ('940001', 941, 'D', 5, 20, 10);

-- A promotion package (Konfig akciiprodtab D, MaterijalTests): package 940010 of promotion AK94
-- (from December 2026 to 2050) is 2 of coffee 940001 at 10 % off and 1 of sugar 940002 at 5 % off.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('940002', 'Secer 94', 'kg', '002', '940001', 'M', 'D', 'D', 1, 40, 45, 45, 50, 50, 45),
       ('940010', 'Paket kafe i secer 94', 'kom', '001', '940001', 'M', 'D', 'N', 1, 0, 160, 160, 160, 160, 160);
INSERT INTO AkciiPromo (Ozn_Akcija, Opis_Akcija, Aktivna, Datum_Poc, Datum_Kr) VALUES ('AK94', 'Paket 94', 'D', '2026-12-01', '2050-12-31');
INSERT INTO AkciiPromoSta (Ozn_Akcija, Sifra_Art_Osnoven, Sifra_Art_Paket, Kolicina, Cena, Rabat)
VALUES ('AK94', '940001', '940010', 2, 60, 10), ('AK94', '940002', '940010', 1, 45, 5);

-- A buyer's order realised in parts (Konfig TipNarBO 55 and az_stanaracreal D, MaterijalTests):
-- order 94/55/1 of client 009401 for 10 of coffee 940001, 4 of them already delivered by invoice
-- 94/10/3 (StaNaracReal).
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Realiziran)
VALUES (94, 55, 1, '009401', '2026-12-05', '2026-12-20', 'N', 708, 'N', 'N', 1, 'P');
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera, Realiziran, Realiz_Kolic)
SELECT NarID, 1, '940001', 10, 60, 60, 18, '001', 0, 'N', 'N', 'kg', 'P', 4 FROM Naracki WHERE Sifra_oe = 94 AND Sifra_nar = 55 AND Broj_nar = 1;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (94, 10, 3, 'I', '1', '009401', '2026-12-06', 'Del od naracka 94/55/1', 'N', 283.2, 43.2, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 94, '10', 3, 1, '2026-12-06', '940001', 'I', 4, 60, 60, 50, 50, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 10 AND Broj_dok = 3;
INSERT INTO StaNaracReal (NarId, Sifra_Art, DokrId, Kolic, Kolic_BO, Sifra_Nar, Datum_Real)
SELECT n.NarID, '940001', d.DokrID, 4, 0, '55', '2026-12-06' FROM Naracki n, Dokr d
WHERE n.Sifra_oe = 94 AND n.Sifra_nar = 55 AND n.Broj_nar = 1 AND d.Sifra_oe = 94 AND d.Sifra_dok = 10 AND d.Broj_dok = 3;

-- Serial numbers of a document's items (Konfig sorandbrstavr D, MaterijalTests): invoice 94/10/2 of
-- 1 of coffee 940001 with serial number SB-94-0001 (BrStavr).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (94, 10, 2, 'I', '1', '009401', '2026-12-04', 'Kafe so seriski broj', 'N', 70.8, 10.8, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 94, '10', 2, 1, '2026-12-04', '940001', 'I', 1, 60, 60, 50, 50, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 10 AND Broj_dok = 2;
INSERT INTO BrStavr (DokrId, Sifra_Art, SeriskiBr) SELECT DokrID, '940001', 'SB-94-0001' FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 10 AND Broj_dok = 2;

-- An invoice paid at once into the cash book (Konfig Upl_Odma_Dokr_Kasa D, MaterijalTests): invoice
-- 94/10/4 and its receipt 1 in cash book 94 (KasStav.DokrId).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (94, 10, 4, 'I', '1', '009401', '2026-12-07', 'Platena vednas', 'N', 70.8, 10.8, 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 94, '10', 4, 1, '2026-12-07', '940001', 'I', 1, 60, 60, 50, 50, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 10 AND Broj_dok = 4;
INSERT INTO KasStav (Sifra_Nal, P_I, Broj_Dok, Broj_Nal, Dod_Datum, Kto_Anal, Sifra_Kup, Dolzi, Opis, Sifra_OE, DokrId)
SELECT 94, 'P', 1, 1, '2026-12-07', '1200', '009401', 70.8, 'Naplata 94/10/4', 94, DokrID FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 10 AND Broj_dok = 4;

-- A document whose items are only its warehouse items (Konfig MagSt_so_tipd 942, MaterijalTests):
-- type 942 (a dispatch by the warehouse) 94/942/1 has 5 of 940001 and 2 of 940002 picked (MagStavr).
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok)
VALUES (942, 'Ispratnica od magacin 94', 10, 'ISPRATNICA', 'D', 'N', '+', 'I', '1', '1', 'N', 'N', 'N', 'D', 12);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (94, 942, 1, 'I', '1', '009401', '2026-12-08', 'Od magacin', 'N', 0, 0, 0);
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Lokacija)
SELECT DokrID, 1, 94, 'I', '940001', 3, 0, '', 'A1' FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 942 AND Broj_dok = 1
UNION ALL SELECT DokrID, 2, 94, 'I', '940002', 2, 0, '', 'A2' FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 942 AND Broj_dok = 1
UNION ALL SELECT DokrID, 3, 94, 'I', '940001', 2, 0, '', 'B1' FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 942 AND Broj_dok = 1;

-- A collective invoice taken over into a document (a-matdok "Prevzemi", MaterijalTests): type 943
-- (Dali_Accru D) 94/943/1 gathers invoice 94/10/3 (4 of 940001) and 94/10/5 (3 of sugar 940002).
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok, Dali_Accru, KoeKto)
VALUES (943, 'Zbirna faktura 94', 10, 'ZBIRNA FAKTURA', 'N', 'N', '+', 'I', '1', '1', 'D', 'N', 'N', 'D', 12, 'D', '1200');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, DanDokCena, Toc200, Danok2, Rok)
VALUES (94, 10, 5, 'I', '1', '009401', '2026-12-09', 'Secer 94', 'N', 141.75, 6.75, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 94, '10', 5, 1, '2026-12-09', '940002', 'I', 3, 45, 45, 40, 40, 5, '002', 'N', 'N' FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 10 AND Broj_dok = 5;
INSERT INTO DokrZb (Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Rok_Dosp, Sifra_Kup, Kasa, Kto, Toc200, Danok1, Danok2)
VALUES (94, 943, 1, '2026-12-10', 15, '009401', 0, '1200', 424.95, 43.2, 6.75);
INSERT INTO DokrZbSta (Sifra_OE, Sifra_Dok, Broj_Dok, Rbr, DokrID)
SELECT 94, 943, 1, Broj_dok - 2, DokrID FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 10 AND Broj_dok IN (3, 5);

-- Cash book 94 (a-kasa, FinansiiTests): statement 1 has receipts of 100 and 50 of the cash group G94
-- and 30 of the group X94; a payout sums a group's receipts with F10 in its amount.
INSERT INTO TipNal (Sifra_Nal, ImeNal, Knizi, SvojNal, MoraSubAn, NorrelorDanok, NorrelorDanokDev, Kto_Blag, Kto_Anal_Def_Blag)
VALUES (94, 'Blagajna 94', 'D', 'D', 'D', 'N', 'N', '1020', '1200');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (94, 1, '2026-12-01');
INSERT INTO BrNal (Sifra_Nal, Broj_Nal) VALUES ('94', '1');
INSERT INTO KasStav (Sifra_Nal, P_I, Broj_Dok, Broj_Nal, Dod_Datum, Kto_Anal, Dolzi, Opis, KasaGrupa)
VALUES (94, 'P', 2, 1, '2026-12-01', '7600', 100, 'Pazar G94', 'G94'), (94, 'P', 3, 1, '2026-12-01', '7600', 50, 'Pazar G94', 'G94'),
       (94, 'P', 4, 1, '2026-12-01', '7600', 30, 'Pazar X94', 'X94');

-- A payment order abroad of client 009401 (a-1450's pick list, SifrarniciTests): 940 to Dobavuvac
-- 94 GmbH, 400 EUR.
INSERT INTO Doznaki (Broj_Doznaka, Datum, Dat_Dosp, Sif_Nalogodav, Sif_Banka, Vo_Korist, KojaVal, Nalog_Opis, Izn_Val1, Izn_Val2)
VALUES (940, '2026-12-03 00:00:00', '2026-12-23 00:00:00', '009401', '000002', 'Dobavuvac 94 GmbH' || char(13) || char(10) || 'Ring 4', 'EUR', 'Kafe 94', 300, 100);

-- A work order of unit 94 (a-priem-proiz / a-treb-proiz, ProizvodstvoTests): order 94/94 makes 20
-- of 940001 (coffee, half a kilo of sugar 940002 each, Sostav); goods taken over from it get the
-- status not for sale (KatStatus 3 Karantin, seed/98e-whm.sql).
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Sifra_Proiz, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan)
VALUES (94, 94, '2026-12-01 00:00:00', '2026-12-01 00:00:00', '2026-12-31 00:00:00', 'Kafe 94', '', 94, '2026-12-31 00:00:00',
    'N', 'N', 0, 0, NULL, 0, 0, 0, 0, 0);
INSERT INTO StaRabNal (RabNalID, Sifra_Art, Kolic, Cena, KontrSer, Kolic_Repro, Proizv_EdVreme, Potros_EdVreme, Sir_Hilz, Opis_StaRab,
    Proc_Proiz_Od_Repro, Proc_Skart_Plan, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Ozn_Dekl, Alt_Kolic)
SELECT RabNalID, '940001', 20, 60, '', 0, 0, 0, 0, '', 0, 0, 0, 0, 0, '', 0 FROM RabNal WHERE Sifra_oeRab = 94 AND Broj_RabN = 94;
INSERT INTO Sostav (Sifra_Art, Sifra_Sur, Ima_Kolic, Cena) VALUES ('940001', '940002', 0.5, 40);

-- A receipt from production with its production records (a-priem-proiz, ProizvodstvoTests):
-- 94/60/9 of work order 94/94, 2 of coffee 940001 in rolls R94-1 (1.2 kg) and R94-2 (0.8 kg).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, Opis, DanDokCena, Toc200, Rok)
VALUES (94, 60, 9, 'V', '2', '2026-12-10', 'Priem kafe 94', 'N', 120, 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 94, '60', 9, 1, '2026-12-10', '940001', 'V', 2, 60, 60, 60, 50, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 60 AND Broj_dok = 9;
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav, Grupa_DokRab, Opis, Kolic_Topli, CasRabLinija)
SELECT d.DokrID, r.RabNalID, 94, '2026-12-10', 'P', 0, '', 0, 0 FROM Dokr d, RabNal r
WHERE d.Sifra_oe = 94 AND d.Sifra_dok = 60 AND d.Broj_dok = 9 AND r.Sifra_oeRab = 94 AND r.Broj_RabN = 94;
INSERT INTO EvProizvod (DokrId, Sifra_Art, Kolic, KontrSer, Kolku_Edinici, Tezina_Bruto, Tezina_Dara, Tezina_Neto, Dolzina_Proiz, Broj_Prekini)
SELECT DokrID, '940001', 1, 'R94-1', 1, 1.3, 0.1, 1.2, 0, 0 FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 60 AND Broj_dok = 9
UNION ALL SELECT DokrID, '940001', 1, 'R94-2', 1, 0.9, 0.1, 0.8, 0, 0 FROM Dokr WHERE Sifra_oe = 94 AND Sifra_dok = 60 AND Broj_dok = 9;

-- Production phases of the work order 94/94 (Konfig rn_sopproces D, ProizvodstvoTests): its
-- process 94 receives in phase 941 and takes materials in phase 942.
INSERT INTO ProizFazi VALUES (941, 'Priem kafe 94', 'V', 'D', 'D', 'D', 'N', 'D', 'D', 'N');
INSERT INTO ProizFazi VALUES (942, 'Melenje 94', 'I', 'D', 'D', 'D', 'N', 'N', 'D', 'N');
INSERT INTO ProizProces VALUES (94, 'Kafe 94');
INSERT INTO ProizProcesFazi VALUES (94, 1, 942, 'Melenje', NULL, '', NULL, '', 941, 942);
UPDATE RabNal SET Sifra_PProces = 94 WHERE Sifra_oeRab = 94 AND Broj_RabN = 94;
