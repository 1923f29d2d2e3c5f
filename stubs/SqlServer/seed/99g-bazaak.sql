-- Stand-in seed of the record screens Baza*/Mask* A..K, unit 92 and its codes.

-- a-avtkont shows a rule's amount as the code typed in its grid ('9 fin-iznos' shows 9): unit 92's
-- group KNIZ92 posts the service invoices (type 660, document group USLUGA66) as unit 66's group
-- does; invoice 92/660/1 of 2 hours of 66001 at 100, 18% VAT (AvtKontTests).
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('KNIZ92', 'Knizenje 92', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('KNIZ92', 92);
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos, Kto_OdDok, Po_Art_Kto) VALUES
    ('KNIZ92', 'USLUGA66', 1, 10, '66120', 'D', '9 fin-iznos', 'D', 'N'),
    ('KNIZ92', 'USLUGA66', 2, 10, '66760', 'P', '0 dok-netobezddv', 'N', 'N'),
    ('KNIZ92', 'USLUGA66', 3, 10, '66230', 'P', '2 dok-ddv', 'N', 'N');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (92, 660, 1, 'I', '1', '000001', '66120', '2024-05-10', 'Uslugi 92', 'N', 236, 36, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 92, '660', 1, 1, '2024-05-10', '66001', 'I', 2, 100, 100, 0, 0, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 92 AND Sifra_dok = 660 AND Broj_dok = 1;

-- Serial numbers on material documents (Konfig matdoksoserbr D, MaterijalTests): fridge 920001 is
-- kept by serial number (RokKontrDali S); unit 92 receives and issues it in a-matdok.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, RokKontrDali)
VALUES ('920001', 'Frizider 92', 'kom', '001', '000001', 'M', 'D', 'D', 1, 100, 150, 150, 150, 150, 150, 'S');

-- The articles' declarations (Konfig dalideklart D, MenadzmentTests): cheese 920002 has its
-- declaration A92 (two marking elements, for buyer 000001); a-devnar checks the mark typed on an item.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('920002', 'Sirenje 92', 'kg', '001', '000001', 'M', 'D', 'D', 1, 100, 120, 120, 120, 120, 120);
INSERT INTO DeklArt (Sifra_Art, Ozn, DeklTekst, ImeArt, Upatstvo) VALUES ('920002', 'A92', 'Sirenje od kravjo mleko, 45% maslenost', 'Sirenje 92', 'Da se cuva na 4 C');
INSERT INTO Oznaka (Sifra_Art, Ozn, Ozn_Elem) VALUES ('920002', 'A92', 'MK-92'), ('920002', 'A92', 'EU-92');
INSERT INTO DeklArtKup (Sifra_Art, Ozn, Sifra_Kup) VALUES ('920002', 'A92', '000001');

-- Kinds of points of sale an article has priority for (Konfig katprior_vidobj D, SifrarniciTests):
-- a-katart's check list shows 921 and 922.
INSERT INTO VidProdObj (Sifra_VPJ, Ime_VPJ) VALUES ('921', 'Kanal 92 Market'), ('922', 'Kanal 92 Kiosk');

-- A client's picture (Konfig slikakompodigni D, SifrarniciTests): client 920001 has a 2 x 1 PNG.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('920001', 'Komintent 92', 'Ulica 92', 'Skopje', '', '', 'D');
INSERT INTO KomSliki (Sifra_Kup, SlikaKom) VALUES ('920001', X'89504E470D0A1A0A0000000D49484452000000020000000108020000007B40E8DD0000000D49444154789C63F8CF0004FF01070001FFE2239E590000000049454E44AE426082');

-- Cash book 92 (Konfig kasstavso4kluca D, FinansiiTests): a-kasa keys its entries also by the
-- kind of cash desk; statement 1 of it, with receipt 5 of the fiscal cash desk (FIS).
INSERT INTO TipNal (Sifra_Nal, ImeNal, Knizi, SvojNal, MoraSubAn, NorrelorDanok, NorrelorDanokDev, Kto_Blag, Kto_Anal_Def_Blag)
VALUES (92, 'Blagajna 92', 'D', 'D', 'D', 'N', 'N', '1020', '1200');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (92, 1, '2026-12-01');
INSERT INTO BrNal (Sifra_Nal, Broj_Nal) VALUES ('92', '1');
INSERT INTO KasStav (Sifra_Nal, P_I, Broj_Dok, TipBlag, Broj_Nal, Dod_Datum, Kto_Anal, Dolzi, Opis)
VALUES (92, 'P', 5, 'FIS', 1, '2026-12-01', '7600', 100, 'Prodazba FIS');

-- The minimum stock of a group of units (Konfig OpomPodMinZalGrOE KNIZ92, MaterijalTests): yogurt
-- 920003, 10 received by unit 92 (receipt 92/20/10), should not fall to 5 in unit 92.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('920003', 'Jogurt 92', 'kom', '001', '000001', 'M', 'D', 'D', 1, 30, 50, 50, 50, 50, 50);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (92, 20, 10, 'V', '2', '000002', '2026-12-01', 'Priem jogurt 92', 'N', 354, 54, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 92, '20', 10, 1, '2026-12-01', '920003', 'V', 10, 30, 30, 30, 30, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 92 AND Sifra_dok = 20 AND Broj_dok = 10;
INSERT INTO OptZalPoOe (Sifra_Art, Sifra_OE, Dozvoleno, MinZal, MaxZal, OptZal) VALUES ('920003', 92, 'D', 5, 20, 10);
-- Unit 92 may not keep cheese 920002 (Konfig prov_optdozv Z refuses it on a receipt).
INSERT INTO OptZalPoOe (Sifra_Art, Sifra_OE, Dozvoleno, MinZal, MaxZal, OptZal) VALUES ('920002', 92, 'N', 0, 0, 0);
-- The yogurt 920003 has the alternative code ALT-92 (Konfig ProvDuplaAltSifra D, SifrarniciTests).
UPDATE KatArt SET alt_sifra = 'ALT-92' WHERE Sifra_Art = '920003';

-- The characteristics of a seventh mark (a-katart lists them for the article, SifrarniciTests):
-- mark 927 has colour (921) and weight (922); yogurt 920003 is of mark 927, its colour white.
INSERT INTO Drugo7 (Sifra_7, Ime_7) VALUES (927, 'Mlecni 92');
INSERT INTO Karakterist (Sifra_Karakt, ImeKarakt) VALUES (921, 'Boja 92'), (922, 'Tezina 92');
INSERT INTO TipKarakt (Sifra_7, Sifra_Karakt) VALUES (927, 921), (927, 922);
UPDATE KatArt SET Drugo7 = 927 WHERE Sifra_Art = '920003';
INSERT INTO KatKarakt (Sifra_Art, Sifra_Karakt, Karakt) VALUES ('920003', 921, 'bela');

-- Promotions of a client division (Konfig AkciiPodelKup 1, AkciiKolicOgr D; UsloviTests): AK92
-- of division 92 in December 2026 has yogurt 920003 and the package cheese 920002.
INSERT INTO KDrugo1 (Sifra_1K, Ime_1K) VALUES (92, 'Podelba 92');
INSERT INTO AkciiPromo (Ozn_Akcija, Opis_Akcija, Aktivna, Datum_Poc, Datum_Kr, Sifra_Podelba) VALUES ('AK92', 'Akcija 92', 'D', '2026-12-01', '2026-12-31', 92);
INSERT INTO AkciiPromoSta (Ozn_Akcija, Sifra_Art_Osnoven, Sifra_Art_Paket, Kolicina, Cena, Rabat) VALUES ('AK92', '920003', '920003', 10, 50, 0);
INSERT INTO AkciiKolic (Ozn_Akcija, Sifra_Art_Paket, Kolic_Plan, Kolic_Ispor) VALUES ('AK92', '920002', 100, 0);

-- Moving animals between farms (a-vnes-dokr-stocar, type K; PlaniranjeTests): document type 921.
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok)
VALUES (921, 'Prenos grla 92', 10, 'PRENOS GRLA', 'D', 'N', '+', 'I', '1', '3', 'N', 'N', 'N', 'N', 12);

-- Account 9201's journal entries (a-gknal shows its balance up to a date, FinansiiTests): 1000
-- debit on 1.11.2026, 300 credit on 15.11.2026, 50 debit on 20.12.2026 (journal 92/1).
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('9201', 'Konto 92', '920');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva) VALUES
    (92, 1, '2026-11-01', '2026-11-01', 92, '9201', 1000, 0), (92, 1, '2026-11-15', '2026-11-15', 92, '9201', 0, 300),
    (92, 1, '2026-12-20', '2026-12-20', 92, '9201', 50, 0);

-- The clothing switches of a-katart (Konfig daliboivel D, SifrarniciTests): size scale 92S.
INSERT INTO VelicSkala (Sifra_VelSkala, Ime_VelSkala) VALUES ('92S', 'Skala 92');

-- Prices per group of units (a-CenGrOrg, CenSporTests): butter 920004; group KNIZ92 has the mark
-- Z92 (Konfig CenGrOrgPoOznaka D), client 920001 gets the butter at 45 by its contract D-92 (Konfig
-- DrBazaSifKup 920001: the second purchase price), and periodic price list type 2 holds it for unit
-- 92 (Konfig Ne902AkoPerCen D: unit 92 gets no price change from there).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena)
VALUES ('920004', 'Puter 92', 'kg', '001', '000001', 'M', 'D', 'D', 1, 40, 60, 60, 60, 60, 60);
UPDATE GrOrg SET Oznaka = 'Z92' WHERE Sif_GrOrg = 'KNIZ92';
INSERT INTO CenDog (Sifra_Kup, TipKup, DogBr, Tip_Cenovnik, PocDatum, KrajDatum, Rok_Dosp, Prioritet, Aktiven, NaslovDok, OpisDog)
VALUES ('920001', 'ALL', 'D-92', 'I', '2026-01-01', '2099-12-31', 15, 1, 'D', 'Dogovor 92', '');
INSERT INTO CenDogSta (Sifra_Kup, TipKup, DogBr, Rbr, Sifra_Art, Cena, DanCena, Uces, Kolic_Dog, AktivenSta, Opis_Cena)
VALUES ('920001', 'ALL', 'D-92', 1, '920004', 45, 'N', 0, 100, 'D', '');
INSERT INTO PerCenCeni (Sifra_TipC, Datum_Od, Datum_Do, Sifra_Art, Cena, Sifra_OE, NabCena)
VALUES ('2', '2026-01-01 00:00:00', '2099-12-31 00:00:00', '920004', 58, 92, 0);

-- A currency invoice's helpers (a-devfri, MenadzmentTests): buyer 920002 has two objects (ImaObj D);
-- work order 92/1 made 12 kg of butter 920004 (its receipt 92/60/1; Konfig PrevzOdRabNVoDF D takes
-- them onto an invoice); invoice 92/110/1 of 3 kg of it has the lot "920004 92:921" on its material
-- document (Konfig daliboivel D shows colour 92 Crvena 92 and size 921 Golema 92).
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, ImaObj) VALUES ('920002', 'Kupuvac 92', 'Ulica 92', 'Skopje', '', '', 'D', 'D');
INSERT INTO KObj (Sifra_Kup, Sifra_Obj, ImeObj, Aktiven) VALUES ('920002', 1, 'Magacin 92', 'D'), ('920002', 2, 'Prodavnica 92', 'D');
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Opis, Sifra_OePrim, Pomosen, ImaDDV, FixTrosoci, Pom_Km)
VALUES (92, 1, '2026-12-01 00:00:00', 'Puter 92', 92, 'N', 'N', 0, 0);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (92, 60, 1, 'V', '2', '2026-12-02', 'Priem puter 92', 'N', 0, 0, 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 92, '60', 1, 1, '2026-12-02', '920004', 'V', 12, 40, 40, 40, 40, 18, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 92 AND Sifra_dok = 60 AND Broj_dok = 1;
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav)
SELECT d.DokrID, r.RabNalID, 92, '2026-12-02', 'G' FROM Dokr d, RabNal r WHERE d.Sifra_oe = 92 AND d.Sifra_dok = 60 AND d.Broj_dok = 1 AND r.Sifra_oeRab = 92 AND r.Broj_RabN = 1;
INSERT INTO Velicina (Sifra_Velic, ImeVelic, SkrImeVelic, OpcStandard) VALUES (921, 'Golema 92', 'L', 'EU');
INSERT INTO DevFra (Sifra_oe, Sifra_dok, Broj_DevF, Datum_dok, KojaVal, Kurs, Sifra_Kup, Kto, Sifra_nal, Broj_Dok)
VALUES (92, 110, 1, '2026-12-03', '978', 61.5, '920002', '1210', 10, 1);
INSERT INTO DevFraStavk (DevFraID, Sifra_Art, Kolic, DevCena, Uces, CenaIznos, PTar, POsn, DenCena, MagCena)
SELECT DevFraID, '920004', 3, 2, 0, 'N', '001', 0, 123, 60 FROM DevFra WHERE Sifra_oe = 92 AND Sifra_dok = 110 AND Broj_DevF = 1;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (92, 110, 1, 'I', '1', '920002', '1210', '2026-12-03', '', 'N', 369, 0, 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena, LotBr)
SELECT DokrID, 92, '110', 1, 1, '2026-12-03', '920004', 'I', 3, 123, 123, 60, 40, 0, '001', 'N', 'N', '920004 92:921' FROM Dokr WHERE Sifra_oe = 92 AND Sifra_dok = 110 AND Broj_dok = 1;
INSERT INTO Boja (Sifra_Boja, ImeBoja, SkrImeBoja, OpcStandard) VALUES (92, 'Crvena 92', 'CR', 'EU');
