-- Issue 23's approvals and management reports (MenOdobTests): unit 49 and its data of 2024 only.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (49, 'Probna 49', 'G', 'M', 'N', 'N', 'Skopje');

-- a-pr_planovi: unit 49's monthly plan PL49 for 2024 (flour 10/20/30 in January to March, juice 5
-- in February).
INSERT INTO PlanAz VALUES (49, 'PL49', 2024, 'M');
INSERT INTO PlanAzSta (Sifra_OE, ImePlan, Godina, PlanGodMes, Rbr, Sifra_Art, Mesec, Kolic, Vred, Proc, Cena) VALUES
    (49, 'PL49', 2024, 'M', 1, '001001', 1, 10, 500, 0, 50),
    (49, 'PL49', 2024, 'M', 1, '001001', 2, 20, 1000, 0, 50),
    (49, 'PL49', 2024, 'M', 1, '001001', 3, 30, 1500, 0, 50),
    (49, 'PL49', 2024, 'M', 2, '002001', 2, 5, 375, 0, 75);

-- a-pregl_per_fitab: table 49, the income of account 7600 (credit balance of the period), posted
-- in unit 49 in journal 49: 100 in January and 500 in March 2024, 200 on 20 March 2023.
INSERT INTO FiTabela VALUES (49, 'Prihodi 49', '', NULL, NULL);
INSERT INTO FiStavki VALUES (49, 1, 'Prihodi', NULL, NULL, 'K', '+', NULL);
INSERT INTO FiKonta (FiID, RbrFi, Kto_Anal, Egzaktno_Kto, TekPocVk, D_P_SD_SP, Znak) VALUES (49, 1, '7600', 'D', 'T', 'SP', '+');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, OdKade, Sts_Kniz, KolkuVrski, RbrNalog, Opis) VALUES
    (49, 1, '2024-01-20', '2024-01-20', 49, '7600', 0, 100, 'S', 'N', 0, 1, 'Prihod'),
    (49, 2, '2024-03-15', '2024-03-15', 49, '7600', 0, 500, 'S', 'N', 0, 1, 'Prihod'),
    (49, 3, '2023-03-20', '2023-03-20', 49, '7600', 0, 200, 'S', 'N', 0, 1, 'Prihod');
