-- Seed of a-sm-cenartprod's group change of sales prices, its tabular screen and the supplier's
-- terms of an article, all of unit 69.

-- Unit 69; layout 69 with its one unit (shelf 69) holding articles 690001 and 690002.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (69, 'Magacin 69', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO LayOut (Sifra_LayOut, Ime_Layout, ParamLayout1, ParamLayout2) VALUES (69, 'Raspored 69', '', '');
INSERT INTO LayOutUnit (Sifra_LayOutUnit, Ime_LayoutUnit, ParamLayoutUnit1, ParamLayoutUnit2) VALUES (69, 'Polica 69', '', '');
INSERT INTO LayOutElem (Sifra_LayOut, Sifra_LayOutUnit, rbr_LayOutUnit) VALUES (69, 69, 1);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, broj_presmgrupa, Sifra_LayOutUnit) VALUES
    ('690001', 'Sok 69 1l', 'kom', '002', '000002', 'M', 'D', 'D', 1, 50, 50, 60, 60, 60, 60, 1, 69),
    ('690002', 'Voda 69 1l', 'kom', '002', '000002', 'M', 'D', 'D', 1, 20, 20, 25, 25, 25, 25, 1, 69);
-- Articles of unit 69 outside the layout: 690003 for the suppliers' terms, 690004 for the
-- tabular screen (each test its own, so that no test's prices reach another's).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, broj_presmgrupa) VALUES
    ('690003', 'Caj 69 100g', 'kom', '002', '000001', 'M', 'D', 'D', 1, 40, 40, 50, 50, 50, 50, 1),
    ('690004', 'Kafe 69 200g', 'kom', '002', '000001', 'M', 'D', 'D', 1, 80, 80, 100, 100, 100, 100, 1);

-- Supplier 690001, from whom unit 69 received 690003 in 2024, and its price list for 2024-2050
-- with 5 % + 2 % + 1 % in cascade on group 1 (the article's). The id is negative so that the
-- lists the tests add keep their ids from 1.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena) VALUES
    ('690001', 'Dobavuvac 69', 'Ulica 69', 'Skopje', '', '4030000000069', 'D', '1');
INSERT INTO Stavr (Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
VALUES (69, 1, 1, 1, '2024-03-01', '690003', '690001', 'V', 10, 40, 40, 40, 40, 0, '002', 0, 'N');
INSERT INTO SMCenDob (SMCenDobID, Sifra_Kup, SMCenDob_Ime, Vazi_Od, Vazi_Do, Rok_Plak, TipRedAkc, Aktiven)
VALUES (-69, '690001', 'Uslovi 69', '2024-01-01 00:00:00', '2050-12-31 00:00:00', 30, 'R', 'D');
INSERT INTO SMCenDob_Sta (SMCenDobID, Sifra_Kup, Broj_PresmGrupa, Sifra_Plak, RabatProc1, Dod_HierRab1, RabatProc2, Dod_HierRab2, RabatProc3, Dod_HierRab3, RabatProc4, RabatProc5)
VALUES (-69, '690001', 1, 0, 5, 'D', 2, 'D', 1, 'D', 0, 0);
