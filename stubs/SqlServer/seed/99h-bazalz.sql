-- Unit 93 and its articles (bazalz): 930001 bread, planned by day and shift in a-planproizdn.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (93, 'Pekara 93', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('930001', 'Leb 93', 'kom', '002', '000001', 'M', 'D', 'D', 1, 20, 30, 30, 30, 30, 30);
-- Flour 930002, which unit 93's records of processing (a-zprerab) turn into bread 930001.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('930002', 'Brasno 93', 'kg', '002', '000001', 'M', 'D', 'D', 1, 25, 25, 25, 25, 25, 25);
