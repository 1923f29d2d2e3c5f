-- Common procedures (OpstiProcTests): the reserved stock of an order group (SP_sonar). Unit 73
-- keeps an open order of type 73, a buyer's order of the order group 3 (the group the order
-- screen asks about for types without a sub-type), for 7 of 001001 on 1.3.2024.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (73, 'Opsti 73', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO TipNarac (Sifra_Nar, ImeNar, Naslov, Plus_Minus, VlIzl, DaliVredn, DaliKolic, DaliDev, Dozv_Neg, Sifra_GrNar)
VALUES (73, 'Naracka 73', 'NARACKA', '+', 'I', 'D', 'D', 'N', 'D', 3);
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Realiziran) VALUES (73, 73, 1, '000001', '2024-03-01', 'N');
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, PTar, POsn)
SELECT NarID, 1, '001001', 7, 55, '002', 5 FROM Naracki WHERE Sifra_oe = 73 AND Sifra_nar = 73 AND Broj_nar = 1;
