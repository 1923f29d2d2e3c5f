-- Report options of issue 53 (ParamOpc9Tests), unit 25's share: two articles with packaging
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
