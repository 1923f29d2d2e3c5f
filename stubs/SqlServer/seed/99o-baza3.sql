-- Stand-in seed of record screens (unit 78).
-- Journal 78/1 (FinansiiTests, Konfig finizvsys D): the rent of 500 on account 4780, spread by the
-- financial keys 781 (300) and 782 (200), then its payment from account 1078.
INSERT INTO TipNal (Sifra_Nal, ImeNal, Knizi, SvojNal) VALUES (78, 'Nalog 78', 'D', 'N');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (78, 1, '2026-12-01');
INSERT INTO BrNal (Sifra_Nal, Broj_Nal) VALUES ('78', '1');
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('4780', 'Zakupnina 78', '478'), ('1078', 'Smetka 78', '107');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, OdKade, Sts_Kniz, KolkuVrski, RbrNalog, Opis, Opis2) VALUES
    (78, 1, '2026-12-01', '2026-12-01', 78, '4780', 500, 0, 'S', 'N', 0, 1, 'Zakupnina 78', ''),
    (78, 1, '2026-12-01', '2026-12-01', 78, '1078', 0, 500, 'S', 'N', 0, 2, 'Plateno 78', '');
INSERT INTO FKluc (Sifra_Kluc, ImeKluc, Kto_Anal, DPKluc) VALUES (781, 'Prodavnica 78', '4780', 'D'), (782, 'Magacin 78', '4780', 'D');
INSERT INTO GstFinKluc (GstID, RbrStavka, Sifra_Kluc, Iznos, Tip_Podatok, Sifra_Podatok, ProcentKluc, ZabelKluc, Sifra_Kl_Sleden, Iskluci)
SELECT GStID, 1, 781, 300, '', '', 0, 'prodavnica', NULL, 'N' FROM GStav WHERE Sifra_Nal = 78 AND Broj_Nal = 1 AND Kto_Anal = '4780';
INSERT INTO GstFinKluc (GstID, RbrStavka, Sifra_Kluc, Iznos, Tip_Podatok, Sifra_Podatok, ProcentKluc, ZabelKluc, Sifra_Kl_Sleden, Iskluci)
SELECT GStID, 2, 782, 200, '', '', 0, 'magacin', NULL, 'N' FROM GStav WHERE Sifra_Nal = 78 AND Broj_Nal = 1 AND Kto_Anal = '4780';
-- A colour and a size of unit 78 (MenadzmentTests: a-devkalk with Konfig daliboivel D keeps an
-- item's colour and size in its warehouse items' lot).
INSERT INTO Boja (Sifra_Boja, ImeBoja, SkrImeBoja, OpcStandard) VALUES (78, 'Sina 78', 'SN', 'EU');
INSERT INTO Velicina (Sifra_Velic, ImeVelic, SkrImeVelic, OpcStandard) VALUES (781, 'Mala 78', 'S', 'EU');
-- Buyer 007801's invoice F-7801 of 1000 and his payment of 1000 in unit 78 (FinansiiTests: with
-- Konfig DenZatv_Dev_Dozvoli D, a-finzatv in domestic amounts settles them).
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('007801', 'Kupuvac 78', 'Ulica 78', 'Bitola', '', '', 'D');
INSERT INTO ANFINDOK (AnID, Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Danok1, Opis) VALUES
    (7801, 78, 801, 7801, 'F-7801', 78, 1, '2026-12-01', '1200', '1', '007801', 1000, 0, '2026-12-01', 30, 0, 'Faktura 78'),
    (7802, 78, 803, 7801, '', 78, 1, '2026-12-01', '1200', '1', '007801', 0, 1000, '2026-12-05', 0, 0, 'Uplata 78');
-- Unit 78 keeps lots (OrgEd.LotoviIma S; ProizvodstvoTests: a requisition for a work order offers
-- the lots in stock): flour 780001 came in with receipt 78/20/7801 in two lots, L78-1 (30) and
-- L78-2 (20); work order 78/78 is open, for raw material 780001 of lot L78-1 (a-treb-proiz with Konfig
-- RabNOELotNeVlezi 78 takes the lot's stock).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad, LotoviIma)
VALUES (78, 'Proizvodstvo 78', 'G', 'M', 'N', 'N', 'Bitola', 'S');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('780001', 'Brasno 78', 'kg', '001', '940001', 'M', 'D', 'D', 1, 30, 35, 35, 40, 40, 35);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (78, 20, 7801, 'V', '2', '000002', 10, 1, '2026-12-01', 'N', 0);
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Lokacija, RokRed, WHMSys, Sifra_Oe_WHM)
SELECT d.DokrID, m.Rbr, 78, 'V', '780001', m.Kolic, 1, m.Lot, '', '271201', '', 78
FROM Dokr d JOIN (SELECT 1 AS Rbr, 30 AS Kolic, 'L78-1' AS Lot UNION ALL SELECT 2, 20, 'L78-2') m
WHERE d.Sifra_oe = 78 AND d.Sifra_dok = 20 AND d.Broj_dok = 7801;
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Sifra_Proiz, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan,
    Sifra_Art_Sur, Lot)
VALUES (78, 78, '2026-12-01 00:00:00', '2026-12-01 00:00:00', '2026-12-31 00:00:00', 'Leb 78', '', 78, '2026-12-31 00:00:00',
    'N', 'N', 0, 0, NULL, 0, 0, 0, 0, 0, '780001', 'L78-1');
-- Group of units G78A with the financial reports' code 78 holds unit 78 (RaznoTests: with Konfig
-- finizvsys D, a-grorg refuses another group with code 78 holding unit 78).
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna, FinIzvKod) VALUES ('G78A', 'Grupa 78', 'N', 78);
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('G78A', 78);
