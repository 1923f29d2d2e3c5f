-- Seed of the stand-in SQL Server (issue 53, part param7): unit 23's rows for the report options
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
-- Unit 23's price changes 902/2301 (RazlCeni, 70-uredi.sql): 001001 on 2026-12-12 with 5 in stock,
-- 001002 on 2026-12-11 with none, 002001 on 2026-12-10 with -2.
INSERT INTO RazlCeni (Sifra_OE, Sifra_Razl, Broj_Razl, Broj_TrgKniga, Datum_Razl, Sifra_Art, Kolic, PocetnaCena, KrajnaCena)
VALUES (23, '902', 2301, 1, '2026-12-12', '001001', 5, 55, 60), (23, '902', 2301, 1, '2026-12-11', '001002', 0, 60, 66),
       (23, '902', 2301, 1, '2026-12-10', '002001', -2, 75, 80);
