-- param8 (unit 24): rows the tests of issue 53's procedures (ParamOpc8Tests) read.
-- a-pregl-abarpak: two cartons with barcodes, 240001 of division 71 and article mark Drugo1 945,
-- 240002 of division 72 without marks.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, sifra_div, Drugo1)
VALUES ('240001', 'Karton 24', 'kom', '002', '000001', 'M', 'D', 'D', 1, 71, 945),
       ('240002', 'Karton 24 mal', 'kom', '002', '000001', 'M', 'D', 'D', 1, 72, NULL);
INSERT INTO ABarPak (Sifra_Art, Nom, Sifra_KatPak, OpisPak, ZaKolic, NetoTez, BrutoTez)
VALUES ('240001', '15310000000241', '1', 'Karton 24', 24, 24, 25),
       ('240002', '15310000000242', '1', 'Karton 12', 12, 12, 12.5);
