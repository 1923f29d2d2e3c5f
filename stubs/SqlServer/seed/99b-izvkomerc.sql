-- Commercial reports of issue 39 (part izvkomerc): unit 87 'Komercijala 87' with documents of
-- September 2027, so no other area's report sees them. Salesmen 87 and 88 form group G87; client
-- 008701 is in client division 1 code 87, 008702 and 008703 in none.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (87, 'Komercijala 87', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Patnici (Sifra_Pat, ImePat, Aktiven) VALUES (87, 'Patnik 87', 'D'), (88, 'Patnik 88', 'D');
INSERT INTO GrPat (Sif_GrPat, Ime_GrPat) VALUES ('G87', 'Patnici 87');
INSERT INTO SGrPat (Sif_GrPat, Sifra_Pat) VALUES ('G87', 87), ('G87', 88);
INSERT INTO KDrugo1 (Sifra_1K, Ime_1K) VALUES (87, 'Podelba 87');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, Kdrugo1, Sifra_Pat) VALUES
    ('008701', 'Kupuvac 8701', 'Ulica 87', 'Skopje', '', '4030000008701', 'D', '1', 87, 87),
    ('008702', 'Kupuvac 8702', 'Ulica 88', 'Skopje', '', '4030000008702', 'D', '1', NULL, 87),
    ('008703', 'Kupuvac 8703', 'Ulica 89', 'Bitola', '', '4030000008703', 'D', '1', NULL, 88);

-- Invoices (type 10) of September 2027: 87/10/1 of 6.9 to 008701 by salesman 87 (1000), 87/10/2 of
-- 7.9 to 008701 by 87 (500), 87/10/3 of 6.9 to 008703 by 88 (300).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Datum_dok, DanDokCena, Kurs, Toc200, Opis)
VALUES (87, 10, 1, 'I', '1', '008701', '87', '2027-09-06', 'N', 1, 1000, 'Prodazba 87-1'),
       (87, 10, 2, 'I', '1', '008701', '87', '2027-09-07', 'N', 1, 500, 'Prodazba 87-2'),
       (87, 10, 3, 'I', '1', '008703', '88', '2027-09-06', 'N', 1, 300, 'Prodazba 87-3');

-- Routes for days (a-periodruti): salesman 87 on 6.9.2027 visits 008701 (invoice 87/10/1) and
-- 008702 (nothing), on 7.9 008701 (87/10/2); salesman 88 on 6.9 visits 008703 (87/10/3).
INSERT INTO RutiZaDatum (Sifra_Pat, Datum, Rbr, Sifra_Kup, Sifra_Obj) VALUES
    ('87', '2027-09-06', 1, '008701', NULL), ('87', '2027-09-06', 2, '008702', NULL),
    ('87', '2027-09-07', 1, '008701', NULL), ('88', '2027-09-06', 1, '008703', NULL);
