-- Stand-in for SQL Server, seed of record screens (tests at the end of AnaliziTests,
-- MaterijalTests, MenadzmentTests): unit 7 and its rows.
-- With Konfig konfpregled D the article-turnover analysis (a-analmatdok) opens on the grid for the
-- operator, on the preview for everyone else.
INSERT INTO KadeDefPregl (Operacija, Sifra_Oper, KadeDefPregl) VALUES ('a-analmatdok', 'operator', 'G'), ('a-analmatdok', NULL, 'E');
-- Unit 7, its group 07 and subgroup 070001, and its flour 070001 (MaterijalTests: a-magstavr with
-- Konfig dalisscc D takes a receipt's flour in on a new pallet and marks the pallet's article).
INSERT INTO Grupi (Sifra_Gr, Ime_Gr) VALUES ('07', 'Grupa 7');
INSERT INTO Podgrupi (Sifra_Podg, Ime_Podg, Sifra_Gr) VALUES ('070001', 'Podgrupa 7', '07');
-- The unit sells in division 7 on the clients' own conditions (OsnUslProd D): client 070001 has 12 %
-- off in division 7, 3 % in division 71 (MaterijalTests: a-matdok with Konfig podelartzarabat V).
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (7, 'Divizija 7');
-- It takes the supplier from the items (Dobav_Stavr V; MaterijalTests: a-magstavr reckons a work order's
-- receipt's yield).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad, OsnUslProd, Sifra_Div, Dobav_Stavr)
VALUES (7, 'Edinica 7', 'G', 'M', 'N', 'N', 'Skopje', 'D', 7, 'V');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena) VALUES
    ('070001', 'Kupuvac 7', 'Ulica 7', 'Skopje', '', '4030000000007', 'D', '1');
INSERT INTO UslKolRabKomint (Sifra_Kup, Sifra_Podelba, Tip_Podelba, Rabat) VALUES ('070001', '7', 'V', 12), ('070001', '71', 'V', 3);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Lokacija)
VALUES ('070001', 'Brasno 7', 'kg', '001', '070001', 'M', 'D', 'D', 1, 30, 35, 35, 40, 40, 35, '');
-- Coffee 070002 has no sale price yet (MenadzmentTests: a-devkalk's price analysis gives it one from
-- the default margin, Konfig def_proc_marza).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Lokacija)
VALUES ('070002', 'Kafe 7', 'kg', '001', '070001', 'M', 'D', 'D', 1, 0, 0, 0, 0, 0, 0, '');
-- Work order 7/7 (coffee 070002 from flour 070001, which weighs 0.5 a unit): its requisition 7/50/701
-- took 40 of it out (20 by weight), its receipt 7/60/701 has no items yet (MaterijalTests: a-magstavr
-- gives the receipt's items their yield against that weight).
UPDATE KatArt SET tezina = 0.5 WHERE Sifra_Art = '070001';
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan)
VALUES (7, 7, '2026-12-01 00:00:00', '2026-12-01 00:00:00', '2026-12-31 00:00:00', 'Kafe 7', '', 7, '2026-12-31 00:00:00',
    'N', 'N', 0, 0, 0, 0, 0, 0, 0);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (7, 50, 701, 'I', '1', 10, 0, '2026-12-02', 'N', 0), (7, 60, 701, 'V', '2', 10, 0, '2026-12-02', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, '070001', 'I', 40, 30, 30, 30, 30, 18, '001', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 7 AND d.Sifra_dok = 50 AND d.Broj_dok = 701;
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav)
SELECT d.DokrID, r.RabNalID, 7, d.Datum_dok, CASE d.Sifra_dok WHEN 50 THEN 'T' ELSE 'P' END
FROM Dokr d JOIN RabNal r ON r.Sifra_oeRab = 7 AND r.Broj_RabN = 7 WHERE d.Sifra_oe = 7 AND d.Sifra_dok IN (50, 60) AND d.Broj_dok = 701;
-- Price bands of the fixed margin: up to 100 adds 15, from 100.01 to 1000 adds 40; medicine 807001
-- (a code of 8, as the fund's articles; MaterijalTests: a receipt of unit 7 with Konfig fix_marza_fond
-- gives its sale price from the band).
INSERT INTO LstPartic (Iznos_Od, Iznos_Do, Izn_Partic, Izn_Marza, Preth_Marza) VALUES (0, 100, 0, 15, 0), (100.01, 1000, 0, 40, 0);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Lokacija)
VALUES ('807001', 'Lek 7', 'kom', '001', '070001', 'M', 'D', 'D', 1, 0, 0, 0, 0, 0, 0, '');
-- Bread 070004 is made of yeast 070003 (0.2 a loaf); unit 7 took in 25 of the yeast on 2026-12-03
-- (ProizvodstvoTests: a-zprerab with Konfig MapArtPrerab D, "Predlozi" proposes the yeast in stock).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Lokacija)
VALUES ('070003', 'Kvasec 7', 'kom', '001', '070001', 'M', 'D', 'D', 1, 10, 10, 10, 12, 12, 10, ''),
       ('070004', 'Leb 7', 'kom', '001', '070001', 'M', 'D', 'D', 1, 20, 20, 20, 25, 25, 20, '');
INSERT INTO Sostav (Sifra_Art, Sifra_Sur, Ima_Kolic, Za_Kolku) VALUES ('070004', '070003', 0.2, 1);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (7, 10, 703, 'V', '2', 10, 0, '2026-12-03', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, '070003', 'V', 25, 10, 10, 10, 10, 18, '001', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 7 AND d.Sifra_dok = 10 AND d.Broj_dok = 703;
