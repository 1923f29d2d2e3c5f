-- Stand-in seed of the material reports' prints and document views (unit 4;
-- IzvMater5OpcTests).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (4, 'Konfekcija 4', 'G', 'M', 'N', 'N', 'Ohrid');
-- Van 404001 (a-vozila, confirm and print: the statement of conformity, sp_PecatiIzjava): its chassis
-- SAS404001 and its confirmation of conformity P-4040.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Cena) VALUES
    ('404001', 'Kombi 4', 'kom', '001', '000401', 'M', 'D', 'D', 1, 0, 0),
    ('404010', 'Kosula 4', 'kom', '001', '000401', 'M', 'D', 'D', 1, 300, 400),
    ('404011', 'Platno 4', 'm', '001', '000401', 'M', 'D', 'D', 1, 50, 60),
    ('404012', 'Kopce 4', 'kom', '001', '000401', 'M', 'D', 'D', 1, 2, 3);
INSERT INTO Vozila (Sifra_Art, KomOznaka, BrSasija, BrMotor, GodProiz, GodModel, PotvrdaSoobr)
VALUES ('404001', 'Kombi 4 L1', 'SAS404001', 'MOT404', '2028', '2028', 'P-4040');
-- Shirt 404010 in blue 404 (a-sostav-t, Konfig daliboivel D: the bill of material by colour): 1.5 m of
-- blue cloth 404011 and 6 buttons 404012 (white 405) a shirt.
INSERT INTO Boja (Sifra_Boja, ImeBoja, SkrImeBoja, OpcStandard) VALUES (404, 'Sina 4', 'SI', 'EU'), (405, 'Bela 4', 'BE', 'EU');
INSERT INTO Velicina (Sifra_Velic, ImeVelic, SkrImeVelic, OpcStandard) VALUES (4041, 'Mala 4', 'S', 'EU'), (4042, 'Golema 4', 'L', 'EU');
INSERT INTO SostavPelveLin (Sifra_Art, Sifra_Boja, Sifra_Sur, Sifra_Boja_Sur, Kolic, Oznaka_Boja) VALUES
    ('404010', 404, '404011', 404, 1.5, 'S'), ('404010', 404, '404012', 405, 6, 'B');
-- Work order 4/401 (a-pec_rabnal with Konfig daliboivel D): 10 blue shirts 404010 at 400, 4 in size
-- 4041 and 6 in size 4042. Unit 4 holds 20 m of cloth 404011 (receipt 4/20/401).
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Opis, Sifra_Proiz, Pomosen) VALUES
    (4, 401, '2029-06-01 00:00:00', 'Kosuli 4', '404010', 'N');
INSERT INTO StaRabNal (RabNalID, Sifra_Art, Kolic, Cena, Kolic_Repro, Opis_StaRab, Alt_Kolic)
SELECT RabNalID, '404010', 10, 400, 0, 'Kosuli', 0 FROM RabNal WHERE Sifra_oeRab = 4 AND Broj_RabN = 401;
INSERT INTO StaRabNalPelveLin (RabNalID, SRNID, Sifra_Boja, Sifra_Velic, Kolic)
SELECT s.RabNalID, s.SRNID, 404, v.Sifra_Velic, v.Kolic FROM StaRabNal s JOIN RabNal r ON r.RabNalID = s.RabNalID
    JOIN (SELECT 4041 AS Sifra_Velic, 4 AS Kolic UNION ALL SELECT 4042, 6) v
WHERE r.Sifra_oeRab = 4 AND r.Broj_RabN = 401;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (4, 20, 401, 'V', '2', '000002', 10, 1, '2029-06-01', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, DanDokCena, DanMagCena)
SELECT DokrID, 4, '20', 401, 1, '2029-06-01', '404011', 'V', 20, 50, 50, 50, 50, 0, '001', 'N', 'N' FROM Dokr WHERE Sifra_oe = 4 AND Sifra_dok = 20 AND Broj_dok = 401;
-- Van 404001 sold on invoice 4/10/401 of 2029-06-10 under its chassis SAS404001 (a-analvoz with Konfig
-- MatDokSoSerBr D: the row's statement of conformity by serial number, sp_PecatiIzjava_Ser) to client 000401.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Danocen, Aktiven) VALUES ('000401', 'Kupuvac 4', 'Ulica 4', 'Ohrid', '4030000000401', 'D');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (4, 10, 401, 'I', '1', '000401', 10, 1, '2029-06-10', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, POsn, PTar, DanDokCena, KontrSer)
SELECT DokrID, 4, 10, 401, 1, '2029-06-10', '404001', '000401', 'I', 1, 20000, 20000, 20000, 18, '001', 'N', 'SAS404001' FROM Dokr WHERE Sifra_oe = 4 AND Sifra_dok = 10 AND Broj_dok = 401;
-- Unit 4's children by age (a-ispfakt "Trebuvanje" with Konfig KojaFirma GradSnez): 12 older and 8
-- younger from 1 June 2029, 14 and 9 from 1 July.
INSERT INTO DecaPoVozrast (Sifra_Oe, Datum, Pogolemi, Pomali) VALUES (4, '2029-06-01 00:00:00', 12, 8), (4, '2029-07-01 00:00:00', 14, 9);
-- Loyalty client 000401 of unit 4 (a-matdok with Konfig VnesKlientVoDokOdOE 4: the client's balance of
-- points, sp_PreglDokKlient_Sumarno) has collected 100 points and was given 30 on invoice 4/10/402.
INSERT INTO Klienti (Sifra_Kor, ImeKlient, Poeni) VALUES ('000401', 'Klient 4', 100);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc, Sifra_Kor, AltBroj, Kasa, Toc200)
VALUES (4, 10, 402, 'I', '1', '000401', 10, 1, '2026-06-11', 'N', 0, '000401', '30', 15, 1230);
