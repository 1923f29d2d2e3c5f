-- Rows only the report screens' option tests need (IzvMaterOpcTests), unit 88.
-- Unit 88, client 008801, article 880001 (tariff 001, 18 %; purchase price 40, sales price 100).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (88, 'Magacin 88', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Aktiven) VALUES ('008801', 'Kupuvac 88', 'Ulica 88', 'Skopje', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Nabavna, Cena) VALUES
    ('880001', 'Artikl 88', 'kom', '001', '000001', 'M', 'D', 40, 100);
-- a-kartart: order 8801 (type 55) of client 008801 for 6 pieces of 880001 at 100, of which 4 were
-- invoiced (invoice 10/8802, at purchase price 40); a receipt (20/8801) of 10 at 40 before it; a retail price change (902) of 6
-- pieces from 100 to 110 on 2026-10-20 and a financial difference of 12 on entry on 2026-10-25.
INSERT INTO Naracki (NarID, Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar) VALUES (8801, 88, 55, 8801, '008801', '2026-11-01');
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, POsn) VALUES (8801, 1, '880001', 6, 100, 18);
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok) VALUES
    (8801, 88, 20, 8801, 'V', '2', NULL, '2026-10-10'),
    (8802, 88, 10, 8802, 'I', '1', '008801', '2026-11-05');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn, NarID) VALUES
    (8801, 88, '20', 8801, 1, '2026-10-10', '880001', NULL, 'V', 10, 40, 40, 40, '001', 18, NULL),
    (8802, 88, '10', 8802, 1, '2026-11-05', '880001', '008801', 'I', 4, 100, 100, 40, '001', 18, '8801');
INSERT INTO RazlCeni (Sifra_OE, Sifra_Razl, Broj_Razl, Broj_TrgKniga, Datum_Razl, Sifra_Art, Kolic, PocetnaCena, KrajnaCena)
VALUES (88, '902', 8801, 1, '2026-10-20', '880001', 6, 100, 110);
INSERT INTO RazlFin (Sifra_oe, Broj_RazlFin, VlIzl, Iznos_Razl, Datum_Dok, Sifra_Art, PTar, POsn)
VALUES (88, 8801, 'V', 12, '2026-10-25', '880001', '001', 18);
-- a-preg_cenpokomint "Izm cenovnici": client 008801's price of 880001 changed from 100 to 95 on
-- 2026-12-01 by operator.
INSERT INTO CenovnikH (Sifra_Kup, Sifra_Art, Cena, StaraCena, Popust, StarPopust, KojCenovnik, Aktiven, Datum, Korisnik)
VALUES ('008801', '880001', 95, 100, 0, 0, '1', 'D', '2026-12-01 10:00:00', 'operator');
-- a-tekzal "Razbij": set 880002 is made of 2 pieces of 880001; 3 sets were received in unit 88.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Nabavna, Cena) VALUES
    ('880002', 'Komplet 88', 'kom', '001', '000001', 'M', 'D', 80, 200);
INSERT INTO Sostav (Sifra_Art, Sifra_Sur, Ima_Kolic, Za_Kolku) VALUES ('880002', '880001', 2, 1);
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok) VALUES (8803, 88, 20, 8803, 'V', '2', '2026-10-12');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (8803, 88, '20', 8803, 1, '2026-10-12', '880002', 'V', 3, 80, 80, 80, '001', 18);
-- a-trg_kniga "Usl" and a-spis_fakt "Vredn plastamb": invoice 10/8802 also bills service 880003
-- (1 at 50) and 5 plastic crates 880009 (0.5 kg each) at 10.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Nabavna, Cena) VALUES
    ('880003', 'Usluga 88', 'h', '001', '000001', 'U', 'D', 0, 50),
    ('880009', 'Gajba 88', 'kom', '001', '000001', 'M', 'D', 10, 10);
INSERT INTO KatAmb (Sifra_Amb, ImeAmb, SodrziArt, VoGAmb, Povratna, DaliPlastika, Tezina_Amb) VALUES ('880009', 'Gajba 88', 0, 0, 'D', 'D', 0.5);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (8802, 88, '10', 8802, 2, '2026-11-05', '880003', '008801', 'I', 1, 50, 50, 0, '001', 18),
    (8802, 88, '10', 8802, 3, '2026-11-05', '880009', '008801', 'I', 5, 10, 10, 10, '001', 18);
-- a-anal_devkalk "Po art": receipt 20/8804 in euros (rate 61.5) of 2 pieces of 880001 at 10 EUR.
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, KojaVal, Kurs) VALUES (8804, 88, 20, 8804, 'V', '2', '2026-10-15', 'EUR', 61.5);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (8804, 88, '20', 8804, 1, '2026-10-15', '880001', 'V', 2, 10, 10, 615, '001', 18);
-- a-anal-dok-stocar "Po kat": livestock document 75/8805 of unit 88, two calves of category R (30 and
-- 45 kg at 200 a kg).
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok) VALUES (8805, 88, 75, 8805, 'V', '2', '2026-11-10');
INSERT INTO DokrStocar (DokrID, Tip, VlIzl, Sifra_TrosM, Sifra_Div, Rbr, BrMarkica, Broj, Tezina, Cena, Sif_Rasa, Datum) VALUES
    (8805, 'R', 'V', 1, 81, 1, 'T-8801', 1, 30, 200, 1, '2026-11-10'),
    (8805, 'R', 'V', 1, 81, 2, 'T-8802', 1, 45, 200, 1, '2026-11-10');
-- a-zal_ponar "Razbij": order 8801 also asks for 2 sets 880002 (4 pieces of 880001 in them).
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, POsn) VALUES (8801, 2, '880002', 2, 200, 18);
-- a-tekzal by a group of units: group G88 holds unit 88.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('G88', 'Grupa 88', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('G88', 88);
-- a-pregl-cenpopodgr: client 008801's own discount of 5 % on subgroup 000001.
INSERT INTO CenPoPodgr (Sifra_Podelba, TipKup, Tip_Podelba, Uces, Uces2) VALUES ('000001', '008801', 'B', 5, 0);
-- a-preg_konsig: consignment entry 48/8801 of unit 88 (declaration ECD-88, euros at 61.5): 10 × 880001 at 2.
INSERT INTO DevKons (Sifra_OE, Sifra_Dok, Broj_Kons, Storno, Identif_Br, Datum_dok, ECD, KojaVal, Kurs, Sifra_kup, VlIzl)
VALUES (88, 48, 8801, 'N', 'K-88', '2026-11-20 00:00:00', 'ECD-88', '978', 61.5, '008801', 'V');
INSERT INTO DevStavKons (Sifra_Oe, Sifra_Dok, Broj_Kons, VlIzl, Datum_Mag, Rbr, Sifra_Art, Kolic, DevCena, CenaIznos, PTar, POsn)
VALUES (88, 48, 8801, 'V', '2026-11-20 00:00:00', 1, '880001', 10, 2, 'C', '001', 18);
-- and its exit 48/8802 of 4 pieces on 2026-11-25.
INSERT INTO DevKons (Sifra_OE, Sifra_Dok, Broj_Kons, Storno, Identif_Br, Datum_dok, ECD, KojaVal, Kurs, Sifra_kup, VlIzl)
VALUES (88, 48, 8802, 'N', 'K-88I', '2026-11-25 00:00:00', 'ECD-88I', '978', 61.5, '008801', 'I');
INSERT INTO DevStavKons (Sifra_Oe, Sifra_Dok, Broj_Kons, VlIzl, Datum_Mag, Rbr, Sifra_Art, Kolic, DevCena, CenaIznos, PTar, POsn)
VALUES (88, 48, 8802, 'I', '2026-11-25 00:00:00', 1, '880001', 4, 2, 'C', '001', 18);
-- a-ceni_po_grorged: 880001 sells at 105 in group G88 (the catalog says 100).
INSERT INTO CenGrOrg (Sifra_Art, Sif_GrOrg, Cena, Dozv, CenaR, Ispraten) VALUES ('880001', 'G88', 105, 'D', 0, '');
