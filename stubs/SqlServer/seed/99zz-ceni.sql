-- FakturiCeniTests: unit 642 and its group of units G642 (a plant), a recipe priced three ways.
-- Cake 642001 is made by recipe R64 of 2 kg of cream 642002 (5 % tax) and 1 of box 642003 (18 %).
-- Planned prices of G642 from 1.1.2026: the cream's 63 stored with tax (DanCena 'D': 60 without),
-- the box's 20 without (23.60 with). Unit 642 received the cream at 40 (10 kg) and at 44 (10 kg):
-- its average purchase price 42, its last one 44 (the catalogue's Nabavna); the box at 10.
-- Production plan G642/1/64 makes 10 cakes: 20 kg of cream and 10 boxes (a-pec_treb_GR).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (642, 'Ceni 64', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna, ZaedPlanCeni, DaliPogon) VALUES ('G642', 'Pogon 642', 'D', 'D', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('G642', 642);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, SpeCena) VALUES
    ('642001', 'Torta 64', 'kom', '002', '000001', 'M', 'D', 'D', 1, 0, 0, 300, 300, 300, 300, 0),
    ('642002', 'Krem 64', 'kg', '002', '000001', 'M', 'D', 'D', 1, 44, 44, 80, 80, 80, 80, 0),
    ('642003', 'Kutija 64', 'kom', '001', '000001', 'M', 'D', 'D', 1, 10, 10, 15, 15, 15, 15, 0);
INSERT INTO CeniPlanski (Sif_GrOrg, Vazi_Od, Sifra_Art, Cena, DanCena) VALUES
    ('G642', '2026-01-01 00:00:00', '642002', 63, 'D'),
    ('G642', '2026-01-01 00:00:00', '642003', 20, 'N');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Kto)
VALUES (642, 20, 1, 'V', '1', '000002', '2026-11-02', 'N', 1, 450, '2200'),
       (642, 20, 2, 'V', '1', '000002', '2026-11-16', 'N', 1, 440, '2200');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 642, '20', d.Broj_dok, s.RBr, d.Datum_dok, s.Sifra_Art, '000002', 'V', s.Kolic, s.Cena, s.Cena, s.Cena, s.Cena, s.POsn, s.PTar, 0, 'N'
FROM Dokr d JOIN (SELECT 1 AS Broj, 1 AS RBr, '642002' AS Sifra_Art, 10 AS Kolic, 40 AS Cena, 5 AS POsn, '002' AS PTar
                  UNION ALL SELECT 1, 2, '642003', 5, 10, 18, '001'
                  UNION ALL SELECT 2, 1, '642002', 10, 44, 5, '002') s ON s.Broj = d.Broj_dok
WHERE d.Sifra_oe = 642 AND d.Sifra_dok = 20;
INSERT INTO SostavKontr VALUES ('642001', 'R64', '642002', 2, 'D', 1, '2026-12-01 00:00:00'),
    ('642001', 'R64', '642003', 1, 'N', 1, '2026-12-01 00:00:00');
INSERT INTO PlanPro (Sif_GrOrg, Sifra_nar, Broj_Plan, Datum_Plan, Za_Datum_Od, Za_Datum_Do, ZabelPlan)
VALUES ('G642', 1, '64', '2026-12-01 00:00:00', '2026-12-02 00:00:00', '2026-12-02 00:00:00', 'Torti');
INSERT INTO PlanProSta (Sif_GrOrg, Sifra_nar, Broj_Plan, Sifra_Art, KontrSer, Rbr, Kolic, Zaliha, GotovSur, Koefic, Presm_Kolic)
VALUES ('G642', 1, '64', '642001', 'R64', 1, 10, 0, 'G', 1, 10);
