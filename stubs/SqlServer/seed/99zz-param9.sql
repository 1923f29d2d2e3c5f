-- Report options (ParamOpc9Tests), unit 25's share: two articles with packaging
-- (a-proizv_spec_pak): 250001 of brand 25 (in brand group 25) with article mark Drugo1 25, and
-- 250002 of brand 26 (no group) with Drugo7 25.
INSERT INTO DrgPodel1 (Sifra_Drg1, Ime_drg1) VALUES ('25', 'Brendovi 25');
INSERT INTO DrgPodel (Sifra_Drg, Ime, Sifra_drg1) VALUES (25, 'Brend 25', '25'), (26, 'Brend 26', NULL);
INSERT INTO Drugo1 (Sifra_1, Ime_1) VALUES (25, 'Oznaka1 25');
INSERT INTO Drugo7 (Sifra_7, Ime_7) VALUES (25, 'Oznaka7 25');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Nabavna, Cena, Sifra_drg, Drugo1, Drugo7) VALUES
    ('250001', 'Sok 25', 'kom', '002', '000001', 'M', 'D', 'D', 20, 30, 25, 25, NULL),
    ('250002', 'Voda 25', 'kom', '002', '000001', 'M', 'D', 'D', 10, 15, 26, NULL, 25);
INSERT INTO KatSpecPakuv (Sifra_Art, Opis_Komp, Tezina, Sifra_TipMat, Vid_Pakuv, Datum) VALUES
    ('250001', 'Shishe 25', 0.05, 1, '1', '2026-01-01'), ('250002', 'Flasha 25', 0.04, 1, '1', '2026-01-01');
-- Unit 25's count of 30.11.2026 (a-kusok_visok_popis): 250001 (location L25) 9 counted of 10,
-- 250002 (no location) 6 of 5.
UPDATE KatArt SET lokacija = 'L25' WHERE Sifra_Art = '250001';
INSERT OR IGNORE INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok) VALUES (25, 'Magacin 25', 'G', 'M', 'N');
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Sifra_dokK, Sifra_dokV, Broj_dok_k, Broj_dok_v)
VALUES (2501, 25, '2026-11-30', 'Popis 25', 'N', 'N', 'N', 991, 992, 0, 0);
INSERT INTO RPopis (IDPopis, Sifra_art, Popis, KnigSost, Cena, DanCena, POsn, Sifra_Tar)
VALUES (2501, '250001', 9, 10, 30, 'N', 5, '002'), (2501, '250002', 6, 5, 15, 'N', 5, '002');
