-- Stand-in for SQL Server, seed part: the reports of the Анализи menu: the view their
-- procedures share and the documents they are tried on.

-- Each item of a stored material document (Stavr by DokrID) with its header (Dokr), article,
-- subgroup, client and type: its value without tax (Iznos) after the item's discount (Uces), the
-- discount (Rabat) and the tax (Danok) at the item's rate (POsn); a price with tax included
-- (DanDokCena 'D') is taken apart; the purchase price (NabCena) is the item's, else the catalog's.
-- A price of 0 counts as not given. Quantities carry the document's sign. A header without items
-- gives one row without an article.
CREATE VIEW AnalStavr AS
SELECT d.DokrID, d.Sifra_oe AS Sifra_OE, o.Imeorg AS ImeOrg, d.Sifra_dok AS Sifra_Dok, t.Imedok AS ImeDok,
       d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok, d.Sifra_nal AS Sifra_Nal, d.Broj_nal AS Broj_Nal, d.VlIzl,
       d.Sifra_Za, d.Sifra_Prim, d.Sifra_Kup, k.ImeKup, k.SMesto, d.Sifra_Obj, d.Sifra_Mest, d.Sifra_Pat, d.Spremil,
       d.Sifra_Div, d.Sifra_Prev, d.DogBr, IFNULL(d.Pec_Fisc, 0) AS Pec_Fisc, d.Datum_Ispor, d.Sifra_Mas, d.Datum_Vnes,
       s.DokID, s.RBr, s.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera, a.Sifra_Podg AS Sifra_Podg, p.Ime_Podg, p.Sifra_gr AS Sifra_Gr, s.PTar,
       IFNULL(s.POsn, 0) AS POsn, IFNULL(s.Kolic, 0) AS Kolic, COALESCE(NULLIF(s.DokCena, 0), s.Cena, 0) AS DokCena,
       IFNULL(s.Uces, 0) AS Uces, COALESCE(NULLIF(s.NabCena, 0), NULLIF(a.Nabavna, 0), NULLIF(s.DokCena, 0), s.Cena, 0) AS NabCena,
       ROUND(IFNULL(s.Kolic, 0) * COALESCE(NULLIF(s.DokCena, 0), s.Cena, 0) * (1 - IFNULL(s.Uces, 0) / 100.0)
             / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END), 2) AS Iznos,
       ROUND(IFNULL(s.Kolic, 0) * COALESCE(NULLIF(s.DokCena, 0), s.Cena, 0) * IFNULL(s.Uces, 0) / 100.0
             / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END), 2) AS Rabat,
       ROUND(IFNULL(s.Kolic, 0) * COALESCE(NULLIF(s.DokCena, 0), s.Cena, 0) * (1 - IFNULL(s.Uces, 0) / 100.0)
             / (CASE WHEN s.DanDokCena = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END) * IFNULL(s.POsn, 0) / 100.0, 2) AS Danok
FROM Dokr d
LEFT JOIN Stavr s ON s.DokrID = d.DokrID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok
LEFT JOIN OrgEd o ON o.Sifra_oe = d.Sifra_oe;

-- Retail price differences (MaskRazlProd, a-razlprod: sp_ZacuvajRazlProd writes its parameters;
-- the item card's sp_Stavr_RazlProd reads them): an increase (VlIzl 'V') or a decrease ('I') of the
-- stock's value at a new price, Iznos_Razl, with tax when DanVredn is 'D'.
CREATE TABLE IF NOT EXISTS RazlProd (
    Sifra_oe INT, Broj_RazlProd INT, VlIzl NVARCHAR(1), Iznos_Razl DECIMAL(18,4), Sifra_nal INT, Broj_nal INT,
    Datum_Dok DATETIME, Sifra_Art NVARCHAR(20) COLLATE NOCASE, PTar NVARCHAR(3), POsn DECIMAL(9,2),
    Kolic DECIMAL(18,4), StaraCena DECIMAL(18,4), NovaCena DECIMAL(18,4), DanVredn NVARCHAR(1)
);

-- The documents the reports are tried on, in unit 1: a receipt (type 20) of sugar and juice and an
-- invoice (type 10) of part of them, the juice at 10 % discount; prices without tax. Neither names
-- a client, so they are no client's open items (a compensation's, a statement's). Then the juice's
-- retail price goes from 90 to 95 for the 48 l left.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (1, 20, 1, 'V', '2', 10, 1, '2026-11-10', 'N', 0), (1, 10, 1, 'I', '1', 10, 2, '2026-12-05', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, i.RBr, d.Datum_dok, i.Art, d.Sifra_Kup, d.VlIzl, i.Kolic, i.Cena, i.Cena, i.Cena, i.Nab, i.POsn, i.PTar, i.Uces, 'N'
FROM Dokr d JOIN (SELECT 20 AS Dok, 1 AS RBr, '001002' AS Art, 100 AS Kolic, 45 AS Cena, 45 AS Nab, 5 AS POsn, '002' AS PTar, 0 AS Uces
                  UNION ALL SELECT 20, 2, '002001', 60, 50, 50, 18, '001', 0
                  UNION ALL SELECT 10, 1, '001002', 20, 60, 45, 5, '002', 0
                  UNION ALL SELECT 10, 2, '002001', 12, 75, 50, 18, '001', 10) i ON i.Dok = d.Sifra_dok
WHERE d.Sifra_oe = 1 AND d.Broj_dok = 1 AND d.Sifra_dok IN (10, 20) AND d.Datum_dok IN ('2026-11-10', '2026-12-05');
INSERT INTO RazlProd (Sifra_oe, Broj_RazlProd, VlIzl, Iznos_Razl, Datum_Dok, Sifra_Art, PTar, POsn, Kolic, StaraCena, NovaCena, DanVredn)
VALUES (1, 1, 'V', 240, '2026-12-10', '002001', '001', 18, 48, 90, 95, 'D');


-- Changes of an article's fixed prices (ObrPromFixCArt, a-promfixcart: sp_PromRazlFixArt; the
-- report a-prom_fix_ceni: sp_PreglRazlFix): the price (TIP 1, 2, 3 the catalog's first three
-- prices, 7 the special one), its old and new value and the date it holds from. The juice's first
-- price went from 70 to 75 on 12-01.
CREATE TABLE RazlFix (
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, Datum_VaziOd DATETIME, TIP NVARCHAR(1), Stara_Cena DECIMAL(18,4),
    Nova_Cena DECIMAL(18,4), SmeniTekCena NVARCHAR(1)
);
INSERT INTO RazlFix VALUES ('002001', '2026-12-01', '1', 70, 75, 'D');

-- Unit 2 trades in foreign currency (a-anal_devkalk, a-anal_devfakt): an import receipt of flour
-- on 10-20, 50 kg at 0.60 EUR at the rate 61.5 with 246 den. of costs, and an export invoice on
-- 10-25, 20 kg at 1.20 EUR at the rate 61.6; prices in the currency, without tax. The unit and the
-- month keep them out of unit 1's stock and the other analyses' periods.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (2, 'Uvoz-izvoz', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc, KojaVal, Kurs, PTrosok)
VALUES (2, 20, 1, 'V', '2', 10, 3, '2026-10-20', 'N', 0, '978', 61.5, 246), (2, 10, 1, 'I', '1', 10, 4, '2026-10-25', 'N', 0, '978', 61.6, 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, '001001', d.VlIzl, i.Kolic, i.Cena, i.Cena, i.Cena, i.Cena, 5, '002', 0, 'N'
FROM Dokr d JOIN (SELECT 20 AS Dok, 50 AS Kolic, 0.6 AS Cena UNION ALL SELECT 10, 20, 1.2) i ON i.Dok = d.Sifra_dok
WHERE d.Sifra_oe = 2 AND d.Broj_dok = 1 AND d.KojaVal = '978';

-- The trade book's entries (a-trg_kniga: sp_KnigaTrg, a-trg_kniga_disk: sp_KnigaTrg_Diskont): one a
-- stored material document of a unit with its value with tax taken in (Zadolzuvanje, its tax
-- VkalkDanok) or given out (Razdolzuvanje, its tax ObvrskaDanok, its purchase value NabVrednost,
-- the part printed on the fiscal printer Fiskalno), and one a price change (RazlCeni, seed/70-uredi.sql)
-- of the stock's value: a raise taken in, a cut given out.
CREATE VIEW TrgKnigaStavki AS
SELECT a.Sifra_OE, date(a.Datum_Dok) AS Datum, a.Sifra_Dok, a.Broj_Dok, MIN(a.ImeDok) AS Opis, '' AS Sifra_Razl,
       SUM(CASE WHEN a.VlIzl = 'V' THEN a.Iznos + a.Danok ELSE 0 END) AS Zadolzuvanje,
       SUM(CASE WHEN a.VlIzl = 'V' THEN a.Danok ELSE 0 END) AS VkalkDanok,
       SUM(CASE WHEN a.VlIzl = 'I' THEN a.Danok ELSE 0 END) AS ObvrskaDanok,
       SUM(CASE WHEN a.VlIzl = 'I' THEN a.Iznos + a.Danok ELSE 0 END) AS Razdolzuvanje,
       ROUND(SUM(CASE WHEN a.VlIzl = 'I' THEN a.Kolic * a.NabCena ELSE 0 END), 2) AS NabVrednost,
       SUM(CASE WHEN a.VlIzl = 'I' AND a.Pec_Fisc <> 0 THEN a.Iznos + a.Danok ELSE 0 END) AS Fiskalno
FROM AnalStavr a WHERE a.Sifra_Art IS NOT NULL GROUP BY a.DokrID
UNION ALL
SELECT r.Sifra_OE, date(r.Datum_Razl), r.Sifra_Razl, r.Broj_Razl, 'Promena na ceni', r.Sifra_Razl,
       ROUND(SUM(CASE WHEN r.KrajnaCena > r.PocetnaCena THEN r.Kolic * (r.KrajnaCena - r.PocetnaCena) ELSE 0 END), 2), 0, 0,
       ROUND(SUM(CASE WHEN r.KrajnaCena < r.PocetnaCena THEN r.Kolic * (r.PocetnaCena - r.KrajnaCena) ELSE 0 END), 2), 0, 0
FROM RazlCeni r GROUP BY r.Sifra_OE, r.Sifra_Razl, r.Broj_Razl, date(r.Datum_Razl);

-- Entries typed into the trade book by hand (MaskKnigaTrg, a-trg_knigavn: SP_ZacuvajKnigaTrg,
-- SP_IzmeniKnigaTrg, sp_PodigniKnigaTrg, sp_BrisiKnigaTrg; listed by a-anal_knigatrg's
-- sp_PregledKnigaTrg) by internal number: unit 1's goods taken over on 11-03 at 1200 den. with
-- 183.05 tax in it.
-- The table is in wtrg.sql with its number only.
ALTER TABLE KnigaTrg ADD COLUMN Sifra_OE INT;
ALTER TABLE KnigaTrg ADD COLUMN Datum_Dok DATETIME;
ALTER TABLE KnigaTrg ADD COLUMN Datum_knz DATETIME;
ALTER TABLE KnigaTrg ADD COLUMN Broj NVARCHAR(30);
ALTER TABLE KnigaTrg ADD COLUMN Opis NVARCHAR(200);
ALTER TABLE KnigaTrg ADD COLUMN ProdVredn DECIMAL(18,2) DEFAULT 0;
ALTER TABLE KnigaTrg ADD COLUMN VkalkDan DECIMAL(18,2) DEFAULT 0;
ALTER TABLE KnigaTrg ADD COLUMN ObvrskaDan DECIMAL(18,2) DEFAULT 0;
ALTER TABLE KnigaTrg ADD COLUMN VrednProd DECIMAL(18,2) DEFAULT 0;
ALTER TABLE KnigaTrg ADD COLUMN NabVred DECIMAL(18,2) DEFAULT 0;
ALTER TABLE KnigaTrg ADD COLUMN Uplata_DR DECIMAL(18,2) DEFAULT 0;
INSERT INTO KnigaTrg (InterenBr, Sifra_OE, Datum_Dok, Datum_knz, Broj, Opis, ProdVredn, VkalkDan, ObvrskaDan, VrednProd, NabVred, Uplata_DR) VALUES (1, 1, '2026-11-03', '2026-11-03', 'P-15', 'Prezemena stoka', 1200, 183.05, 0, 0, 0, 0);

-- Stock levels of an article in a unit (a-optzal_oe, MaskOptZalOe: sp_ZacuvajOptZalPoOe,
-- sp_PodigniOptZalPoOe, sp_BrisiOptZalPoOe; set for many articles by a-optzal_oe_oe's
-- sp_PromOptZalPoOe; read by the reports of the stock levels): minimum, maximum, optimal and
-- compulsory stock and whether the unit may keep it (Dozvoleno). The juice in unit 1 should stay
-- between 100 and 300 l, best 200.
CREATE TABLE OptZalPoOe (
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, Sifra_OE INT, Dozvoleno NVARCHAR(1), MinZal DECIMAL(18,4) DEFAULT 0,
    MaxZal DECIMAL(18,4) DEFAULT 0, OptZal DECIMAL(18,4) DEFAULT 0, MustStock DECIMAL(18,4) DEFAULT 0
);
INSERT INTO OptZalPoOe VALUES ('002001', 1, 'D', 100, 300, 200, 0);

-- The stock of each article in each unit from the stored items (Vlez in, Izlez out), with the
-- unit's levels of it (OptZalPoOe) when it has them: the stock-level reports read it.
CREATE VIEW ZalihaNivoa AS
SELECT z.Sifra_OE, o.ImeOrg, z.Sifra_Art, a.ImeArt, a.EdMera, a.Kto, a.Sifra_Podg, p.Sifra_gr AS Sifra_Gr, a.Lokacija,
       z.Vlez, z.Izlez, z.Vlez - z.Izlez AS Zaliha, n.Dozvoleno, IFNULL(n.MinZal, 0) AS MinZal, IFNULL(n.MaxZal, 0) AS MaxZal,
       IFNULL(n.OptZal, 0) AS OptZal, IFNULL(n.MustStock, 0) AS MustStock, n.Sifra_Art IS NOT NULL AS ImaNivoa
FROM (SELECT u.Sifra_OE, u.Sifra_Art, SUM(u.Vlez) AS Vlez, SUM(u.Izlez) AS Izlez
      FROM (SELECT Sifra_OE, Sifra_Art, CASE WHEN VlIzl = 'V' THEN Kolic ELSE 0 END AS Vlez, CASE WHEN VlIzl = 'I' THEN Kolic ELSE 0 END AS Izlez
            FROM Stavr WHERE Sifra_Art IS NOT NULL
            UNION ALL SELECT Sifra_OE, Sifra_Art, 0, 0 FROM OptZalPoOe) u
      GROUP BY u.Sifra_OE, u.Sifra_Art) z
JOIN KatArt a ON a.Sifra_Art = z.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
LEFT JOIN OrgEd o ON o.Sifra_OE = z.Sifra_OE
LEFT JOIN OptZalPoOe n ON n.Sifra_Art = z.Sifra_Art AND n.Sifra_OE = z.Sifra_OE;

-- Two stored payment orders abroad for their review (a-anal_1450, sp_Anal_1450_1451), from two
-- ordering clients.
INSERT INTO Doznaki (Broj_Doznaka, Datum, Dat_Dosp, Sif_Nalogodav, Sif_Banka, Vo_Korist, KojaVal, Nalog_Opis, Izn_Val1, Izn_Val2) VALUES
 (901, '2026-12-01 00:00:00', '2026-12-20 00:00:00', '000001', '000002', 'Partner GmbH', 'EUR', 'Uvoz masini', 1000, 250),
 (902, '2026-12-02 00:00:00', '2026-12-22 00:00:00', '000002', '000002', 'Trade Ltd', 'USD', 'Licenca', 300, NULL);
