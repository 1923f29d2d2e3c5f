-- Seed of the stand-in SQL Server: unit 23's rows for the report options
-- tests (ParamOpc7Tests).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (23, 'Parametri 23', 'G', 'M', 'N', 'N', 'Skopje');
-- Unit group GR23 (unit 23 only); holder 00002301 of unit 23 and its loan 23/1: one unpaid
-- instalment of 700 due 1.1.2027.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GR23', 'Grupa 23', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR23', 23);
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor)
VALUES (23, '00002301', 'Kreditna 23', 'Skopje', '0101990455023', 'D', 9000, '000001', '0008');
INSERT INTO Kredit (Sifra_oe, Broj_kredit, Sifra_Kor, Datum_Kredit, DatumPoc_Kredit, Broj_rati, VkupenProcQualerex,
    Nacin_presm, VkupnaGlavnica, VkupnaKamata, PlatenoVednas, Kurs, OpisKredit, Status_kredit, ProcQualerex)
VALUES (23, 1, '00002301', '2026-11-01', '2027-01-01', 1, 0, 1, 700, 0, 0, 1, 'Masina', 1, 0);
INSERT INTO KreditTransakc (Sifra_oe, Broj_kredit, Rbr_KreditTrans, Dolzi, Pobaruva, Kurs, Datum_Dosp, Plateno_Dolzi, Plateno_Pobaruva)
VALUES (23, 1, 1, 700, 0, 1, '2027-01-01', 0, 0);
-- Salesman 23 in salesmen's group P23; his merchandiser's record at client 000002's shop
-- (a-mcpregtrans; MCStavki, 93-servis.sql): shelf low on 2026-12-20.
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (23, 'Patnik 23', 'D');
INSERT INTO GrPat (Sif_GrPat, Ime_GrPat) VALUES ('P23', 'Patnici 23');
INSERT INTO SGrPat (Sif_GrPat, Sifra_Pat) VALUES ('P23', 23);
INSERT INTO MCStavki VALUES ('2026-12-20 00:00:00', 23, '000002', 1, 1, NULL);
-- Unit 23's price changes 902/2301 (RazlCeni, 70-uredi.sql): 001001 on 2031-06-12 with 5 in stock,
-- 001002 on 2031-06-11 with none, 002001 on 2031-06-10 with -2.
INSERT INTO RazlCeni (Sifra_OE, Sifra_Razl, Broj_Razl, Broj_TrgKniga, Datum_Razl, Sifra_Art, Kolic, PocetnaCena, KrajnaCena)
VALUES (23, '902', 2301, 1, '2031-06-12', '001001', 5, 55, 60), (23, '902', 2301, 1, '2031-06-11', '001002', 0, 60, 66),
       (23, '902', 2301, 1, '2031-06-10', '002001', -2, 75, 80);
-- Client 002301 of client class 1 number 23 and client 002302 without; unit 23's invoices 10/1 and
-- 10/2 of article 002301 to each on 2031-06-05: 2 x 100 and 3 x 10 without tax.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('002301', 'Artikal 23', 'kom', '002', '000001', 'M', 'D', 'D', 1, 10, 10, 10, 10, 10, 10);
INSERT INTO KDrugo1 (Sifra_1K, Ime_1K) VALUES (23, 'Klasa 23');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, Kdrugo1) VALUES
    ('002301', 'Kupuvac 2301', 'Ulica 23', 'Skopje', '', '4030000002301', 'D', 23),
    ('002302', 'Kupuvac 2302', 'Ulica 23', 'Skopje', '', '4030000002302', 'D', NULL);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (23, 10, 1, 'I', '1', '002301', '2031-06-05', 'N', 1, 200, 'Prodazba 23-1'),
       (23, 10, 2, 'I', '1', '002302', '2031-06-05', 'N', 1, 30, 'Prodazba 23-2');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 23, '10', d.Broj_dok, 1, d.Datum_dok, '002301', d.Sifra_Kup, 'I', CASE d.Broj_dok WHEN 1 THEN 2 ELSE 3 END,
       CASE d.Broj_dok WHEN 1 THEN 100 ELSE 10 END, CASE d.Broj_dok WHEN 1 THEN 100 ELSE 10 END, 0, 0, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 23 AND d.Sifra_dok = 10;
