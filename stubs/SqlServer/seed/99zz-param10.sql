-- Report options (ParamOpc10Tests), unit 26: articles 260001 of brand 2601 (in the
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
-- Financial and price differences of 260001 on 6.1.2031, booked in journal 26/1 on 10.1.2031 and
-- in journal 26/2 on 10.2.2031 (a-kartart's journal dates).
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (26, 1, '2031-01-10'), (26, 2, '2031-02-10');
INSERT INTO RazlFin (Sifra_oe, Broj_RazlFin, VlIzl, Iznos_Razl, Sifra_nal, Broj_nal, Datum_Dok, Sifra_Art, POsn) VALUES
    (26, 2601, 'V', 10, 26, 1, '2031-01-06', '260001', 0), (26, 2602, 'V', 20, 26, 2, '2031-01-06', '260001', 0);
INSERT INTO RazlProd (Sifra_oe, Broj_RazlProd, VlIzl, Iznos_Razl, Sifra_nal, Broj_nal, Datum_Dok, Sifra_Art, POsn, Kolic, StaraCena, NovaCena, DanVredn) VALUES
    (26, 2601, 'V', 30, 26, 1, '2031-01-06', '260001', 0, 10, 100, 103, 'D'), (26, 2602, 'V', 40, 26, 2, '2031-01-06', '260001', 0, 10, 103, 107, 'D');
