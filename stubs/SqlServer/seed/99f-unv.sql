-- Stand-in for SQL Server, the helper procedures of the processing, transfer and printing screens
-- (UnvOpcTests): unit 91 and its rows. The unit gives quantity discounts on
-- its invoices (Rabati3 3, KolicUslRabat A; the ranges of seed 98g-akcii.sql).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad, Rabati3, KolicUslRabat)
VALUES (91, 'Edinica 91', 'G', 'M', 'N', 'N', 'Skopje', '3', 'A');

-- Accounts 9110 and 9111 (synthetic 911) posted in unit 91, 9112 not.
INSERT INTO Sint (Kto_Sint, ImeSint) VALUES ('911', 'Smetki 91');
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('9110', 'Blagajna 91', '911'), ('9111', 'Ziro 91', '911'), ('9112', 'Rezerva 91', '911');
-- Their postings, rows 1 and 2 of journal 10/91, which a-barajdok (GLK) finds by their
-- descriptions.
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (10, 91, '2024-03-05');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, Opis, Opis2, RbrNalog) VALUES
    (10, 91, '2024-03-05', '2024-03-05', 91, '9110', 100, 0, 'Uplata 91', 'B-9101', 1),
    (10, 91, '2024-03-05', '2024-03-05', 91, '9111', 0, 100, 'Isplata 91', 'B-9102', 2);

-- a-virman: client 009101 (a limit of 2 open invoices, division 91) with two bank accounts (Konfig
-- kom_banki_sifr D lists them), supplier 009102 owed 500 due and 300 due in a hundred years, 100 of
-- it paid (the clients' documents are in journal 91/91).
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Danocen, Aktiven, ImaBanka, Limit_Dolzi, Kdrugo1) VALUES
    ('009101', 'Kupuvac 91', 'Ulica 91', 'Skopje', '4030000009101', 'D', 'D', 2, '91'),
    ('009102', 'Dobavuvac 91', 'Ulica 92', 'Skopje', '4030000009102', 'D', 'N', 0, NULL);
INSERT INTO KBanki (Sifra_Kup, Sifra_Ban, RbrBan, ZiroSka, ImeKor, IBAN) VALUES
    ('009101', 300, 1, '300000000091011', 'Glavna', ''),
    ('009101', 210, 2, '210000000091012', '', '');
INSERT INTO ANFINDOK (AnID, Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Opis) VALUES
    (9101, 91, 20, 9101, '9101', 91, 91, '2024-01-10', '2200', '2', '009102', 0, 500, '2024-01-10', 30, 'Faktura 91'),
    (9102, 91, 20, 9102, '9102', 91, 91, '2024-06-01', '2200', '2', '009102', 0, 300, '2024-06-01', 36500, 'Faktura 91 so dolg rok'),
    (9103, 91, 30, 9103, '9103', 91, 91, '2024-02-01', '2200', '2', '009102', 100, 0, '2024-02-01', 0, 'Isplata 91');

-- a-matdok: client 009101 owes 250 for an invoice due long ago (one open invoice) and has a limit
-- of 1000 for division 91 (Konfig LimitPoDiv); its article 910001 of division 91 is also known by
-- its own code; its alternative code is 0091000.
INSERT INTO ANFINDOK (AnID, Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Opis) VALUES
    (9104, 91, 10, 9104, '9104', 91, 91, '2024-01-15', '1200', '1', '009101', 250, 0, '2024-01-15', 15, 'Faktura 91 za kupuvac');
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (91, 'Divizija 91');
INSERT INTO KomLimitDiv (Sifra_Kup, Sifra_Div, Iznos) VALUES ('009101', 91, 1000);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, sifra_div, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, alt_sifra, Datum_Art_Poc, Datum_Cena) VALUES
    ('910001', 'Artikl 91', 'kom', '002', '000001', 91, 'M', 'D', 0, 80, 100, 100, 118, '0091000', '2024-01-01 00:00:00', '2024-01-01 00:00:00');
INSERT INTO SifKupArt (Sifra_Kup, Sifra_art, Sifra_Art_Kup, Prik_Fakt) VALUES ('009101', '910001', 'K-91', 'D');
-- Its barcode, typed as +5310000091001 into an article field.
INSERT INTO ABARKOD (Sifra_Art, Nom, ZaKolic) VALUES ('910001', '5310000091001', 1);
-- An earlier invoice of unit 91, number 9100, with no client (the arrows of a-matdok reach it).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, DanDokCena, Pec_Fisc, Toc200)
VALUES (91, 10, 9100, 'I', '1', '2024-01-05', 'N', 0, 0);
-- A receipt of 910001 into unit 91 (30 pieces at 80, 5 % off: 76 net) and the article's stock limits
-- there (F7 on an item shows them when Konfig f7_min_nab_c_koiorg / f7_opt_zal ask).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, DanDokCena, Pec_Fisc, Toc200)
VALUES (91, 20, 9101, 'V', '2', '2024-01-04', 'N', 0, 2280);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, Uces, POsn, PTar, DanDokCena)
SELECT DokrID, 91, 20, 9101, 1, '2024-01-04', '910001', 'V', 30, 80, 80, 100, 5, 5, '002', 'N' FROM Dokr WHERE Sifra_oe = 91 AND Sifra_dok = 20 AND Broj_dok = 9101;
INSERT INTO OptZalPoOe (Sifra_Art, Sifra_OE, Dozvoleno, MinZal, MaxZal, OptZal) VALUES ('910001', 91, 'D', 2, 20, 10);
-- A promotion for client division 91: 910001 at 10 % off (Konfig AkciiPodelKup 1).
INSERT INTO AkciiPromo (Ozn_Akcija, Opis_Akcija, Aktivna, Datum_Poc, Datum_Kr, Sifra_Podelba) VALUES ('AK91', 'Akcija 91', 'D', '2024-01-01', '2099-12-31', 91);
INSERT INTO AkciiPromoSta (Ozn_Akcija, Sifra_Art_Osnoven, Sifra_Art_Paket, Kolicina, Cena, Rabat) VALUES ('AK91', '910001', '910001', 1, 100, 10);
-- A second article of subgroup 000001, 910002, and client 009101's price list of both articles at
-- 100 (a-vnes_cenpokomint; with Konfig podgr_isti_ceni 000001 a new price goes to the whole subgroup).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, lokacija, Datum_Art_Poc, Datum_Cena) VALUES
    ('910002', 'Artikl 91 B', 'kom', '002', '000001', 'M', 'D', 0, 80, 100, 100, 118, 'R91', '2024-01-01 00:00:00', '2024-01-01 00:00:00');
INSERT INTO Cenovnik (Sifra_Kup, Sifra_Art, Cena, SpeCena, Popust, SpePopust, KojCenovnik, Aktiven, PopustGot, DanCeni) VALUES
    ('009101', '910001', 100, 0, 0, 0, '', 'D', 0, 'N'),
    ('009101', '910002', 100, 0, 0, 0, '', 'D', 0, 'N');
-- Client 009101's one vehicle, 910003 (Konfig autoauto: a service work order proposes it).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena) VALUES
    ('910003', 'Vozilo 91', 'kom', '001', '000001', 'M', 'D', 0, 0, 0, 0, 0, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
INSERT INTO Vozila (Sifra_Art, Registracija, BrSasija, BrMotor, GodProiz, Sifra_Kup) VALUES ('910003', 'SK-9101-AA', 'WVW91000000009101', 'M91', 2020, '009101');
-- A second vehicle, 910004 (confirmation of conformity P-9104), sold to client 009103 on delivery
-- note 91/140/9110 (chassis in KontrSer).
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Danocen, Aktiven) VALUES ('009103', 'Kupuvac vozilo 91', 'Ulica 93', 'Skopje', '4030000009103', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena) VALUES
    ('910004', 'Vozilo 91 B', 'kom', '001', '000001', 'M', 'D', 0, 0, 0, 0, 0, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
INSERT INTO Vozila (Sifra_Art, Registracija, BrSasija, BrMotor, GodProiz, PotvrdaSoobr, Sifra_Kup) VALUES ('910004', 'SK-9103-AA', 'WVW91000000009103', 'M93', 2021, 'P-9104', '009103');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc, Toc200, TekstPred)
VALUES (91, 140, 9110, 'I', '1', '009103', '2024-05-02', 'N', 0, 1180, 'Garancija 2 godini');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, POsn, PTar, DanDokCena, KontrSer)
SELECT DokrID, 91, 140, 9110, 1, '2024-05-02', '910004', '009103', 'I', 1, 1000, 1000, 1000, 18, '001', 'N', 'WVW91000000009103' FROM Dokr WHERE Sifra_oe = 91 AND Sifra_dok = 140 AND Broj_dok = 9110;
