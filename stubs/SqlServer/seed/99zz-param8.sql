-- Unit 24: rows the tests of the report procedures (ParamOpc8Tests) read.
-- a-pregl-abarpak: two cartons with barcodes, 240001 of division 71 and article mark Drugo1 945,
-- 240002 of division 72 without marks.
-- 240001 is packed in crates 950009 (a-zbpr_amboe's full packaging).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, sifra_div, Drugo1, Sifra_Amb)
VALUES ('240001', 'Karton 24', 'kom', '002', '000001', 'M', 'D', 'D', 1, 71, 945, '950009'),
       ('240002', 'Karton 24 mal', 'kom', '002', '000001', 'M', 'D', 'D', 1, 72, NULL, NULL);
INSERT INTO ABarPak (Sifra_Art, Nom, Sifra_KatPak, OpisPak, ZaKolic, NetoTez, BrutoTez)
VALUES ('240001', '15310000000241', '1', 'Karton 24', 24, 24, 25),
       ('240002', '15310000000242', '1', 'Karton 12', 12, 12, 12.5);
-- a-zbpr_ambkup, unit 24 on 5.12.2026: crates 950009 out to client 240001 (type G97, 3 crates) and
-- to client 240002 (mark KDrugo2 945, 5 crates); 240001 also got 20 cartons 240001 full in 2 crates.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (24, 'Magacin 24', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Aktiven, TipKup, Kdrugo2) VALUES
    ('240001', 'Kupuvac 24', 'Ulica 24', 'Skopje', 'D', 'G97', NULL),
    ('240002', 'Kupuvac 24 B', 'Ulica 24', 'Skopje', 'D', NULL, 945);
-- a-ocek_realiz: client 240002's sales rep is 81 now, its invoice 24002 was made by 71.
UPDATE Komint SET Sifra_Pat = 81 WHERE Sifra_Kup = '240002';
-- Both went with carrier 000001; a-zb-mark-prev's "without payment" leaves out 24001, paid in cash
-- (cash journal 24). For a-sumpregl_podok 24001 was prepared by "ana" and entered on 5.12, 24002 by
-- "operator" on 7.12.
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Sifra_Prev, Spremil, Datum_Vnes) VALUES
    (24001, 24, 10, 24001, 'I', '1', '240001', '2026-12-05', 'N', 1, 50, '000001', 'ana', '2026-12-05 10:00:00'),
    (24002, 24, 10, 24002, 'I', '1', '240002', '2026-12-05', 'N', 1, 50, '000001', 'operator', '2026-12-07 10:00:00');
UPDATE Dokr SET Sifra_Pat = 71 WHERE DokrID = 24002;
INSERT INTO KasStav (Sifra_Nal, P_I, Broj_Dok, Dod_Datum, Kto_Anal, Sifra_Kup, Dolzi, Opis, Sifra_OE, DokrId)
VALUES (24, 'P', 24001, '2026-12-05', '100', '240001', 50, 'Faktura 24/10/24001', 24, 24001);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn, BrAmbal) VALUES
    (24001, 24, '10', 24001, 1, '2026-12-05', '950009', '240001', 'I', 3, 10, 10, 10, '001', 18, NULL),
    (24001, 24, '10', 24001, 2, '2026-12-05', '240001', '240001', 'I', 20, 1, 1, 1, '001', 18, 2),
    (24002, 24, '10', 24002, 1, '2026-12-05', '950009', '240002', 'I', 5, 10, 10, 10, '001', 18, NULL);
