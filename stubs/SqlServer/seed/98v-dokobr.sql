-- Document operations and record screens of unit 60 (DokObrTests).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (60, 'Edinica 60', 'G', 'M', 'N', 'N', 'Skopje');
-- Shop layouts 60 and 61 and their units 60 and 61 (a-layout, a-layoutunit), and the units each layout holds
-- in their order (a-layoutelem, BazaLayOutElem).
INSERT INTO LayOut (Sifra_LayOut, Ime_Layout, ParamLayout1, ParamLayout2) VALUES (60, 'Raspored 60', '', ''), (61, 'Raspored 61', '', '');
INSERT INTO LayOutUnit (Sifra_LayOutUnit, Ime_LayoutUnit, ParamLayoutUnit1, ParamLayoutUnit2) VALUES (60, 'Vlez', '', ''), (61, 'Kasa', '', '');
CREATE TABLE LayOutElem (Sifra_LayOut INT, Sifra_LayOutUnit INT, rbr_LayOutUnit INT);
-- Which cost centre a document's costs are booked to, by partner, unit and document type
-- (a-konfazurtros, BazaKonfAzurTros); the whole set is one record.
CREATE TABLE KonfAzurTros (Sifra_Pat INT, Sifra_Oe INT, Sifra_Dok INT, Sifra_TrosM INT);
-- A receipt type of this unit with its reversal type (a-storno, ObrStorno: TipDok.Sifra_Dok_Storno),
-- and unit 60's receipt 601/1 of 15.3.2024 from supplier 000002: 10 kg of sugar at 100 (5% VAT).
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok, Sifra_Dok_Storno) VALUES
    (601, 'Priem 60', 10, 'PRIEM', 'D', 'N', '+', 'V', '1', '2', 'N', 'N', 'N', 'D', 12, 602),
    (602, 'Storno priem 60', 10, 'STORNO PRIEM', 'D', 'N', '-', 'V', '1', '2', 'N', 'N', 'N', 'D', 12, NULL);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Pec_Fisc)
VALUES (60, 601, 1, 'V', '2', '000002', '2024-03-15', 'Priem 60', 'N', 1050, 50, 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT DokrID, 60, 601, 1, 1, Datum_dok, '001002', '000002', 'V', 10, 100, 100, 100, 100, 5, '002', 0, 'N'
FROM Dokr WHERE Sifra_oe = 60 AND Sifra_dok = 601 AND Broj_dok = 1;
-- Which document reverses which (UnvStorno.DodajDokrStorno).
CREATE TABLE DokrStorno (Dokr_ID_Orig INT, Dokr_ID_Storno INT);
-- The trade book's list (a-matpreg_trg_kniga: sp_Matic_Pregled @Tabela='KnigaTrg' reads lkp_KnigaTrg):
-- each entry by its internal number and description; unit 60's entry 60 of 10.5.2024.
CREATE VIEW lkp_KnigaTrg AS SELECT InterenBr AS Sifra, Opis AS Ime, Broj AS Ime2 FROM KnigaTrg;
INSERT INTO KnigaTrg (InterenBr, Sifra_OE, Datum_Dok, Datum_knz, Broj, Opis, ProdVredn, VkalkDan, ObvrskaDan, VrednProd, NabVred, Uplata_DR)
VALUES (60, 60, '2024-05-10', '2024-05-10', 'TK-60', 'Kniga 60', 500, 76.27, 0, 0, 400, 0);
