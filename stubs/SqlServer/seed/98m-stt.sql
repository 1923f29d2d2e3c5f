-- Management reports of MeniDod50 (h50): stock of unit 51 in March 2023 for a-outof
-- (sp_Zaliha_KriticnaZaliha). 001001: 100 in, 70 sold -> 30 left, 13 days of stock at March's
-- rate; 001002: 50 in, 50 sold on 15.03 -> out of stock since then; 002001: 100 in, 10 sold.
INSERT OR IGNORE INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok) VALUES (51, 'Magacin 51', 'G', 'M', 'N');
INSERT INTO Stavr (Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena) VALUES
    (51, 'PRI', 1, 1, '2023-03-01', '001001', 'V', 100, 38.5),
    (51, 'PRI', 1, 2, '2023-03-01', '001002', 'V', 50, 45),
    (51, 'PRI', 1, 3, '2023-03-01', '002001', 'V', 100, 50),
    (51, 'FAK', 1, 1, '2023-03-05', '002001', 'I', 10, 75),
    (51, 'FAK', 2, 1, '2023-03-10', '001001', 'I', 40, 55),
    (51, 'FAK', 3, 1, '2023-03-15', '001002', 'I', 50, 60),
    (51, 'FAK', 4, 1, '2023-03-20', '001001', 'I', 30, 55);
