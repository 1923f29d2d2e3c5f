-- Seed of a-sm-cenartprod's group change of sales prices, its tabular screen and the supplier's
-- terms of an article (h1), all of unit 69.

-- Unit 69; layout 69 with its one unit (shelf 69) holding articles 690001 and 690002.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (69, 'Magacin 69', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO LayOut (Sifra_LayOut, Ime_Layout, ParamLayout1, ParamLayout2) VALUES (69, 'Raspored 69', '', '');
INSERT INTO LayOutUnit (Sifra_LayOutUnit, Ime_LayoutUnit, ParamLayoutUnit1, ParamLayoutUnit2) VALUES (69, 'Polica 69', '', '');
INSERT INTO LayOutElem (Sifra_LayOut, Sifra_LayOutUnit, rbr_LayOutUnit) VALUES (69, 69, 1);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, broj_presmgrupa, Sifra_LayOutUnit) VALUES
    ('690001', 'Sok 69 1l', 'kom', '002', '000002', 'M', 'D', 'D', 1, 50, 50, 60, 60, 60, 60, 1, 69),
    ('690002', 'Voda 69 1l', 'kom', '002', '000002', 'M', 'D', 'D', 1, 20, 20, 25, 25, 25, 25, 1, 69);
