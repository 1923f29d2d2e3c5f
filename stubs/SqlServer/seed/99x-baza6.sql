-- baza6 (unit 6): rows the tests of the reached Konfig/option procedures read.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (6, 'Magacin 6', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('600001', 'Kutija 6', 'kom', '002', '000001', 'M', 'D', 'D', 1, 100, 100, 150, 150, 150, 150),
       ('600002', 'Kesa 6', 'kom', '002', '000001', 'M', 'D', 'D', 1, 10, 10, 15, 15, 15, 15);
-- a-naracka_scan "po lokacija" and a-profak's print with Konfig PecNaracPoLok D (sp_VratiLokacii): the
-- box 600001 is kept in location A6, the bag 600002 in B6; order 6/55/6001 has 3 boxes and 7 bags.
UPDATE KatArt SET lokacija = CASE Sifra_Art WHEN '600001' THEN 'A6' ELSE 'B6' END WHERE Sifra_Art IN ('600001', '600002');
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Uces, Rok) VALUES
    (6, 55, 6001, '000001', '2026-12-10 00:00:00', 'N', 0, 'N', 'N', 1, 0, 0);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, ImeMat, EdMera, Lokacija)
SELECT n.NarID, s.RBr, s.Art, s.Kolic, s.Cena, s.Cena, 5, '002', 0, k.ImeArt, k.EdMera, s.Lok
FROM Naracki n JOIN (SELECT 1 AS RBr, '600001' AS Art, 3 AS Kolic, 150 AS Cena, 'A6' AS Lok UNION ALL SELECT 2, '600002', 7, 15, 'B6') s
JOIN KatArt k ON k.Sifra_Art = s.Art
WHERE n.Sifra_oe = 6 AND n.Sifra_nar = 55 AND n.Broj_nar = 6001;
-- a-profak with Konfig PocSifArtSoSerBr 6000 (the order screens ask the serial numbers of articles
-- 6000...): pro-forma 6/10/6002 holds 3 boxes 600001 with serial numbers 1 to 3 (KontrSer "SB>from-to").
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Uces, Rok) VALUES
    (6, 10, 6002, '000001', '2026-12-10 00:00:00', 'N', 0, 'N', 'N', 1, 0, 0);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, ImeMat, EdMera, KontrSer)
SELECT n.NarID, 1, '600001', 3, 150, 150, 5, '002', 0, 'Kutija 6', 'kom', 'SB>0000000001-0000000003'
FROM Naracki n WHERE n.Sifra_oe = 6 AND n.Sifra_nar = 10 AND n.Broj_nar = 6002;
-- a-profak with Konfig nar_form_avt_minmaxopt D (sp_ProvPoslStsNar): pro-forma 6/10/6003 already printed
-- (Stat_Nar P) may not be changed; 6/10/6004, still in preparation (N), may.
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Uces, Rok) VALUES
    (6, 10, 6003, '000001', '2026-12-11 00:00:00', 'P', 0, 'N', 'N', 1, 0, 0),
    (6, 10, 6004, '000001', '2026-12-11 00:00:00', 'N', 0, 'N', 'N', 1, 0, 0);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, ImeMat, EdMera)
SELECT n.NarID, 1, '600002', n.Broj_nar - 6000, 15, 15, 5, '002', 0, 'Kesa 6', 'kom'
FROM Naracki n WHERE n.Sifra_oe = 6 AND n.Sifra_nar = 10 AND n.Broj_nar IN (6003, 6004);
-- a-matdok's take-over with Konfig Prevz_Pecat D (sp_Pecat_Art_Po_PopisDok): client 000601's
-- stocktaking documents (unit 2, type 1, count 1): on 5.12.2026 10 boxes 600001 of which 7 counted,
-- 12 bags 600002 all counted; on 8.12.2026 4 more boxes, 3 counted; on 20.12.2026 (outside the
-- range asked) 5 boxes, none counted.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('000601', 'Kupuvac 6', 'Ulica 6', 'Skopje', '', '', 'D');
INSERT INTO PopisDok (Sifra_Oe, Sifra_Dok, Broj_Dok, RbrPopis, Datum_Dok, Sifra_Kup, Sifra_Obj, Sifra_Art, Kolic, Popis, Ostaveno) VALUES
    (2, 1, 601, 1, '2026-12-05', '000601', NULL, '600001', 10, 7, 7),
    (2, 1, 601, 1, '2026-12-05', '000601', NULL, '600002', 12, 12, 12),
    (2, 1, 602, 1, '2026-12-08', '000601', NULL, '600001', 4, 3, 3),
    (2, 1, 603, 1, '2026-12-20', '000601', NULL, '600001', 5, 0, 0);
-- a-matdok with Konfig dalistil D (sp_ZacuvajMagStavrOdStavr): transfers of type 606 (Sifra_Za 3)
-- from unit 6 to its second warehouse, unit 606.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (606, 'Magacin 606', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok)
VALUES (606, 'Prenos 6', 10, 'PRENOSNICA', 'D', 'N', '+', 'I', '1', '3', 'N', 'N', 'N', 'N', 12);
-- a-kasa with Konfig fakt_od_kasa_AM D (sp_VnesFaktOdUplati, sp_OznProknizenKasStav): cash book 6 with
-- its open statement 1, for client 000601's payments.
INSERT INTO TipNal (Sifra_Nal, ImeNal, Knizi, SvojNal, MoraSubAn, NorrelorDanok, NorrelorDanokDev, Kto_Blag, Kto_Anal_Def_Blag)
VALUES (6, 'Blagajna 6', 'D', 'D', 'D', 'N', 'N', '1020', '1200');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (6, 1, '2026-12-01');
INSERT INTO BrNal (Sifra_Nal, Broj_Nal) VALUES ('6', '1');
-- a-priem-proiz under the firm mask GS1_128 with Konfig TrebaZaKolicVoAbarKod D (sp_NajdiBarKodPaket):
-- unit 607 keeps lots; its open work order 607/6071 makes boxes 600001, whose carton (ABarPak) holds 12
-- under barcode 5300000060012.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad, LotoviIma)
VALUES (607, 'Proizvodstvo 607', 'G', 'M', 'N', 'N', 'Skopje', 'D');
INSERT INTO ABarPak (Sifra_Art, Nom, Sifra_KatPak, OpisPak, ZaKolic, NetoTez, BrutoTez) VALUES ('600001', '5300000060012', '6', 'Karton 6', 12, 0, 0);
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Sifra_Proiz, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan)
VALUES (607, 6071, '2026-12-01 00:00:00', '2026-12-01 00:00:00', '2026-12-20 00:00:00', 'Kutii 6', '', 607, '2026-12-20 00:00:00',
    'N', 'N', 0, 0, NULL, 0, 0, 0, 0, 0);
INSERT INTO StaRabNal (RabNalID, Sifra_Art, Kolic, Cena, KontrSer, Kolic_Repro, Proizv_EdVreme, Potros_EdVreme, Sir_Hilz, Opis_StaRab,
    Proc_Proiz_Od_Repro, Proc_Skart_Plan, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Ozn_Dekl, Alt_Kolic)
SELECT RabNalID, '600001', 24, 150, '', 0, 0, 0, 0, '', 0, 0, 0, 0, 0, '', 0 FROM RabNal WHERE Sifra_oeRab = 607 AND Broj_RabN = 6071;
