-- Report options of issue 53 (ParamOpc10Tests), unit 26: articles 260001 of brand 2601 (in the
-- collective brand 26) and 260002 of brand 2602, received on 5.1.2031.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (26, 'Magacin 26', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO DrgPodel1 (Sifra_Drg1, Ime_drg1) VALUES ('0026', 'Brendovi 26');
INSERT INTO DrgPodel (Sifra_Drg, Ime, Sifra_drg1) VALUES (2601, 'Brend 2601', 26), (2602, 'Brend 2602', NULL);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Cena, sifra_drg) VALUES
    ('260001', 'Kafe 26', 'kom', '002', 'M', 'D', 'D', 1, 50, 100, 2601),
    ('260002', 'Caj 26', 'kom', '002', 'M', 'D', 'D', 1, 20, 40, 2602);
INSERT INTO Stavr (Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena) VALUES
    (26, 20, 1, '2031-01-05', '260001', 'V', 10, 50), (26, 20, 1, '2031-01-05', '260002', 'V', 5, 20);
