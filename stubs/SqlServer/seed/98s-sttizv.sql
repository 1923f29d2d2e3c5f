-- Sales-to-trade reports of MeniDod50: unit 57's sales for a-SalesToTrade, a-sttc
-- (sp_ProdPoMesArtHier) and a-sttkupbrend (sp_ProdazbaPoPodelbi). Two articles in one category
-- tree (5731 > 5721 > 5711 and 5712): 057001 (chocolate, 0.1 kg, 10 a carton, 5 cartons a
-- pallet) sold to 057001 of trade channel 571 and 057002 (sweets, 5712) to 057002 of channel
-- 572, on invoices (type 10) of salesman 71 (seed/92-uslovi.sql) in January and March 2023 and
-- 2024 (the three oldest taken over, Prenesen, for a-prevz-neprevz-dok); stock received on
-- 2.1.2023.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok) VALUES (57, 'Magacin 57', 'G', 'M', 'N');
INSERT INTO VidProdObj (Sifra_VPJ, Ime_VPJ) VALUES ('571', 'Kanal 57 Market'), ('572', 'Kanal 57 Diskont');
INSERT INTO KatHier (Sifra_KHier, Ime_KHier, Sifra_KHier_Hier, Alt_ImeKHier) VALUES
    ('5731', 'Konditori 57', NULL, 'Confectionery 57'),
    ('5721', 'Slatki 57', '5731', 'Sweets 57'),
    ('5711', 'Cokoladni 57', '5721', 'Chocolate 57'),
    ('5712', 'Bonboni 57', '5721', 'Candies 57');
INSERT INTO KatArt (Sifra_Art, imeart, alt_ime, Sifra_KHier, tezina, imakomerc, ImaPaleta) VALUES
    ('057001', 'Cokolado 57', 'Chocolate bar 57', '5711', 0.1, 10, 5),
    ('057002', 'Bonboni 57', 'Candies 57', '5712', 0.2, 20, 4);
INSERT INTO Komint (Sifra_Kup, ImeKup, Sifra_VPJ) VALUES ('057001', 'Market 57', '571'), ('057002', 'Diskont 57', '572');
INSERT INTO Stavr (Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena) VALUES
    (57, 'PRI', 1, 1, '2023-01-02', '057001', NULL, 'V', 1000, 40),
    (57, 'PRI', 1, 2, '2023-01-02', '057002', NULL, 'V', 1000, 30);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_Pat, Datum_dok, DanDokCena, Prenesen) VALUES
    (57, 10, 1, 'I', '1', '057001', 71, '2023-01-10', 'N', 'D'), (57, 10, 2, 'I', '1', '057002', 71, '2023-03-10', 'N', 'D'),
    (57, 10, 3, 'I', '1', '057001', 71, '2024-01-15', 'N', 'D'), (57, 10, 4, 'I', '1', '057001', 71, '2024-03-05', 'N', NULL),
    (57, 10, 5, 'I', '1', '057002', 71, '2024-03-12', 'N', NULL);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, DanDokCena)
SELECT d.DokrID, 57, '10', d.Broj_dok, 1, d.Datum_dok, CASE WHEN d.Sifra_Kup = '057001' THEN '057001' ELSE '057002' END,
       d.Sifra_Kup, 'I', i.Kolic, i.Cena, i.Cena, 'N'
FROM Dokr d JOIN (SELECT 1 AS Br, 30 AS Kolic, 60 AS Cena UNION ALL SELECT 2, 40, 45 UNION ALL SELECT 3, 50, 60
                  UNION ALL SELECT 4, 20, 60 UNION ALL SELECT 5, 60, 45) i ON i.Br = d.Broj_dok
WHERE d.Sifra_oe = 57 AND d.Sifra_dok = 10;
