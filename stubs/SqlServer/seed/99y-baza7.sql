-- Stand-in for SQL Server, seed of baza7 (issue 42, round 4; tests at the end of AnaliziTests,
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
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad, OsnUslProd, Sifra_Div)
VALUES (7, 'Edinica 7', 'G', 'M', 'N', 'N', 'Skopje', 'D', 7);
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena) VALUES
    ('070001', 'Kupuvac 7', 'Ulica 7', 'Skopje', '', '4030000000007', 'D', '1');
INSERT INTO UslKolRabKomint (Sifra_Kup, Sifra_Podelba, Tip_Podelba, Rabat) VALUES ('070001', '7', 'V', 12), ('070001', '71', 'V', 3);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Lokacija)
VALUES ('070001', 'Brasno 7', 'kg', '001', '070001', 'M', 'D', 'D', 1, 30, 35, 35, 40, 40, 35, '');
-- Coffee 070002 has no sale price yet (MenadzmentTests: a-devkalk's price analysis gives it one from
-- the default margin, Konfig def_proc_marza).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Lokacija)
VALUES ('070002', 'Kafe 7', 'kg', '001', '070001', 'M', 'D', 'D', 1, 0, 0, 0, 0, 0, 0, '');
