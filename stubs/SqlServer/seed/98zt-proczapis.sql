-- Stand-in seed of the write procedures (ProcZapisTests), all in unit 83:
-- client 830001, articles 830001 and 830002 (a sales price list of 830002 is made by the test),
-- the client's pro-forma 83/10/1 of 2 x 830001 at 50, and its loyalty card holder 83000001
-- (type 0008).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (83, 'Prodavnica 83', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('830001', 'Kupuvac 83', 'Ulica 83', 'Skopje', '', '', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Nom) VALUES
    ('830001', 'Oriz 83 1kg', 'kg', '002', '000001', 'M', 'D', 'D', 1, 40, 40, 50, 50, 50, 50, ''),
    ('830002', 'Grav 83 1kg', 'kg', '002', '000001', 'M', 'D', 'D', 1, 80, 80, 100, 100, 100, 100, '');
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Uces, Kasa, Rok)
VALUES (83, 10, 1, '830001', '2026-12-01', '2026-12-05', 'N', 105, 'D', 'D', 1, 0, 0, 0);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 1, '830001', 2, 50, 50, 5, '002', 0, 'D', 'D', 'kg' FROM Naracki WHERE Sifra_oe = 83 AND Sifra_nar = 10 AND Broj_nar = 1;
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor)
VALUES (83, '83000001', 'Ana Kartickova', 'Skopje', '8301990455001', 'D', 3000, '830001', '0008');
