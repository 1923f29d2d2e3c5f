-- Management reports of MeniDod50: stock of unit 51 in March 2023 for a-outof
-- (sp_Zaliha_KriticnaZaliha). 001001: 100 in, 70 sold -> 30 left, 13 days of stock at March's
-- rate; 001002: 50 in, 50 sold on 15.03 -> out of stock since then; 002001: 100 in, 10 sold.
-- The sales by article hierarchy and buyer type (a-mes_kanali/_trade/_area,
-- sp_ProdazbaPoArtHierarhii) take the buyers of those invoices: 000511 (type T51, retail buyer
-- kind 72, region R51) and 000512 (M, 71, R52), with a sale in January 2023 and one in March
-- 2022 to compare.
INSERT INTO Gtipkup (TipKup, ImeTipKup) VALUES ('T51', 'Trgovija 51');
INSERT INTO GRegion (Sifra_Reg, ImeRegion) VALUES ('R51', 'Region 51 Sever'), ('R52', 'Region 51 Jug');
INSERT INTO Komint (Sifra_Kup, ImeKup, TipKup, Sifra_Tip, Sifra_reg) VALUES ('000511', 'Market 51', 'T51', '72', 'R51'), ('000512', 'Veletrgovija 51', 'M', '71', 'R52');
INSERT OR IGNORE INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok) VALUES (51, 'Magacin 51', 'G', 'M', 'N');
INSERT INTO Stavr (Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena) VALUES
    (51, 'PRI', 1, 1, '2023-03-01', '001001', NULL, 'V', 100, 38.5),
    (51, 'PRI', 1, 2, '2023-03-01', '001002', NULL, 'V', 50, 45),
    (51, 'PRI', 1, 3, '2023-03-01', '002001', NULL, 'V', 100, 50),
    (51, 'FAK', 1, 1, '2023-03-05', '002001', '000511', 'I', 10, 75),
    (51, 'FAK', 2, 1, '2023-03-10', '001001', '000511', 'I', 40, 55),
    (51, 'FAK', 3, 1, '2023-03-15', '001002', '000512', 'I', 50, 60),
    (51, 'FAK', 4, 1, '2023-03-20', '001001', '000512', 'I', 30, 55),
    (51, 'PRI', 2, 1, '2022-03-01', '001001', NULL, 'V', 5, 38.5),
    (51, 'FAK', 5, 1, '2022-03-15', '001001', '000511', 'I', 5, 50),
    (51, 'PRI', 3, 1, '2023-01-01', '001002', NULL, 'V', 5, 45),
    (51, 'FAK', 6, 1, '2023-01-20', '001002', '000511', 'I', 5, 60);
