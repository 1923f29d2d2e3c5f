-- Sales-to-trade reports of MeniDod50 (h56): unit 57's sales for a-SalesToTrade and a-sttc
-- (sp_ProdPoMesArtHier). Two articles in one category tree (5731 > 5721 > 5711): 057001
-- (chocolate, 0.1 kg, 10 a carton, 5 cartons a pallet) sold to 057001 of trade channel 571 and
-- 057002 (sweets) to 057002 of channel 572; sales in January and March 2023 and 2024, stock
-- received on 2.1.2023.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok) VALUES (57, 'Magacin 57', 'G', 'M', 'N');
INSERT INTO VidProdObj (Sifra_VPJ, Ime_VPJ) VALUES ('571', 'Kanal 57 Market'), ('572', 'Kanal 57 Diskont');
INSERT INTO KatHier (Sifra_KHier, Ime_KHier, Sifra_KHier_Hier, Alt_ImeKHier) VALUES
    ('5731', 'Konditori 57', NULL, 'Confectionery 57'),
    ('5721', 'Slatki 57', '5731', 'Sweets 57'),
    ('5711', 'Cokoladni 57', '5721', 'Chocolate 57');
INSERT INTO KatArt (Sifra_Art, imeart, alt_ime, Sifra_KHier, tezina, imakomerc, ImaPaleta) VALUES
    ('057001', 'Cokolado 57', 'Chocolate bar 57', '5711', 0.1, 10, 5),
    ('057002', 'Bonboni 57', 'Candies 57', '5711', 0.2, 20, 4);
INSERT INTO Komint (Sifra_Kup, ImeKup, Sifra_VPJ) VALUES ('057001', 'Market 57', '571'), ('057002', 'Diskont 57', '572');
INSERT INTO Stavr (Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena) VALUES
    (57, 'PRI', 1, 1, '2023-01-02', '057001', NULL, 'V', 1000, 40),
    (57, 'PRI', 1, 2, '2023-01-02', '057002', NULL, 'V', 1000, 30),
    (57, 'FAK', 1, 1, '2023-01-10', '057001', '057001', 'I', 30, 60),
    (57, 'FAK', 2, 1, '2023-03-10', '057002', '057002', 'I', 40, 45),
    (57, 'FAK', 3, 1, '2024-01-15', '057001', '057001', 'I', 50, 60),
    (57, 'FAK', 4, 1, '2024-03-05', '057001', '057001', 'I', 20, 60),
    (57, 'FAK', 5, 1, '2024-03-12', '057002', '057002', 'I', 60, 45);
