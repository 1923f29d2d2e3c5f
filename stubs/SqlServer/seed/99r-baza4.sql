-- Stand-in seed of record screens (unit 46).
-- Unit 46 keeps lots by row (OrgEd.LotoviIma D; ProizvodstvoTests: a requisition with Konfig
-- PredlLotZaLokacVoTreb proposes the last lot received): flour 460001, kept at location R46, came in
-- with receipt 46/20/4601 of 2026-12-01 in lot L46-1 (30) and with receipt 46/20/4602 of
-- 2026-12-05 in lot L46-2 (20); work order 46/46 is open. The first came in on pallet (SSCC)
-- 046000000000046013 (MaterijalTests: a-magstavr with Konfig dalisscc refuses it on another receipt).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad, LotoviIma)
VALUES (46, 'Proizvodstvo 46', 'G', 'M', 'N', 'N', 'Bitola', 'D');
-- Bread 460002 is made of it (ProizvodstvoTests: a-zprerab with Konfig rabnal_gen_zap D keeps its
-- records under work order 46/46).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Lokacija)
VALUES ('460001', 'Brasno 46', 'kg', '001', '940001', 'M', 'D', 'D', 1, 30, 35, 35, 40, 40, 35, 'R46'),
    ('460002', 'Leb 46', 'kom', '001', '940001', 'M', 'D', 'D', 1, 20, 25, 25, 30, 30, 25, '');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (46, 20, 4601, 'V', '2', '000002', 10, 1, '2026-12-01', 'N', 0), (46, 20, 4602, 'V', '2', '000002', 10, 1, '2026-12-05', 'N', 0);
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Lokacija, RokRed, WHMSys, Sifra_Oe_WHM, SSCC_Oznaka)
SELECT d.DokrID, 1, 46, 'V', '460001', CASE d.Broj_dok WHEN 4601 THEN 30 ELSE 20 END, 1,
    CASE d.Broj_dok WHEN 4601 THEN 'L46-1' ELSE 'L46-2' END, '', '271201', '', 46,
    CASE d.Broj_dok WHEN 4601 THEN '046000000000046013' END
FROM Dokr d WHERE d.Sifra_oe = 46 AND d.Sifra_dok = 20 AND d.Broj_dok IN (4601, 4602);
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Sifra_Proiz, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan)
VALUES (46, 46, '2026-12-01 00:00:00', '2026-12-01 00:00:00', '2026-12-31 00:00:00', 'Leb 46', '', 46, '2026-12-31 00:00:00',
    'N', 'N', 0, 0, NULL, 0, 0, 0, 0, 0);
