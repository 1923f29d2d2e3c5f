-- Rows only the document prints' tests need (IzvMater2OpcTests), unit 95 (of part isporaki), March
-- 2028, which no other part uses; client 009510, articles 95xxxx, document types 954 and 955.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Aktiven) VALUES ('009510', 'Kupuvac 95', 'Ulica 95', 'Skopje', 'D');
-- 950001 is packed in crates 950009 (10 to a crate); 950002 is a vehicle (Vozila); 950003 is meat.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Nabavna, Cena, Sifra_Amb) VALUES
    ('950001', 'Artikl 95', 'kom', '001', '000001', 'M', 'D', 40, 100, '950009'),
    ('950002', 'Vozilo 95', 'kom', '001', '000001', 'M', 'D', 9000, 10000, NULL),
    ('950003', 'Meso 95', 'kg', '001', '000001', 'M', 'D', 30, 50, NULL),
    ('950009', 'Gajba 95', 'kom', '001', '000001', 'M', 'D', 10, 10, NULL);
INSERT INTO KatAmb (Sifra_Amb, ImeAmb, SodrziArt, VoGAmb, Povratna, DaliPlastika, Tezina_Amb) VALUES ('950009', 'Gajba 95', 10, 0, 'D', 'D', 0.5);
INSERT INTO Vozila (Sifra_Art, KomOznaka, BrSasija, BrMotor, GodProiz, Registracija) VALUES ('950002', 'Kamion 95', 'SAS-9502', 'MOT-9502', '2027', 'SK-9502-AA');

-- Invoice 95/10/9501 to 009510 on order 9501 (25 pieces of 950001 ordered, 20 delivered, 5 not: the
-- undelivered line StaNeReal): 20 pieces of 950001 in 2 crates, and 2 crates 950009 billed. Its
-- warehouse item carries serial number SR-9501 (KatSerKlas).
INSERT INTO Naracki (NarID, Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar) VALUES (9501, 95, 55, 9501, '009510', '2028-03-01');
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, POsn) VALUES (9501, 1, '950001', 25, 100, 18);
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200) VALUES
    (9501, 95, 10, 9501, 'I', '1', '009510', '2028-03-02', 'N', 1, 2383.6);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn, NarID, BrAmbal) VALUES
    (9501, 95, '10', 9501, 1, '2028-03-02', '950001', '009510', 'I', 20, 100, 100, 40, '001', 18, '9501', 2),
    (9501, 95, '10', 9501, 2, '2028-03-02', '950009', '009510', 'I', 2, 10, 10, 10, '001', 18, NULL, NULL);
INSERT INTO StaNeReal (DokrId, NarId, Sifra_art, Kolic_Nar, Kolic_Real, Opis, AktNeakt) VALUES (9501, 9501, '950001', 25, 20, 'Artikl 95', 'A');
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, SpecOzn) VALUES (9501, 1, 95, 'I', '950001', 20, 'SR-9501');
INSERT INTO KatSerKlas (Sifra_Art, KontrSer, KontrSerExt, Opis, GodProiz) VALUES ('950001', 'SR-9501', 'EXT-9501', 'Serija 95', 2027);

-- Invoice 95/10/9502 of the vehicle 950002 (printed in the vehicle form, Spec_Forma_Pec V; its
-- alternative number names the vehicle).
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200, Spec_Forma_Pec, AltBroj) VALUES
    (9502, 95, 10, 9502, 'I', '1', '009510', '2028-03-03', 'N', 1, 11800, 'V', '950002');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (9502, 95, '10', 9502, 1, '2028-03-03', '950002', '009510', 'I', 1, 10000, 10000, 9000, '001', 18);

-- Collective invoice 95/955/9501 (type 955, Dali_Accru D) gathering the delivery notes 95/954/9503
-- (8 kg of 950003 at 50) and 95/954/9504 (4 kg at 50 and 10 pieces of 950001 at 100) to 009510.
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok, Dali_Accru) VALUES
    (954, 'Ispratnica 95', 10, 'ISPRATNICA', 'D', 'N', '+', 'I', '1', '1', 'N', 'N', 'N', 'D', 2, 'N'),
    (955, 'Zbirna faktura 95', 10, 'ZBIRNA FAKTURA', 'N', 'N', '+', 'I', '1', '1', 'D', 'N', 'N', 'D', 2, 'D');
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, DanDokCena, Kurs, Toc200) VALUES
    (9503, 95, 954, 9503, 'I', '1', '009510', '2028-03-05', 'N', 1, 472),
    (9504, 95, 954, 9504, 'I', '1', '009510', '2028-03-06', 'N', 1, 1416);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (9503, 95, '954', 9503, 1, '2028-03-05', '950003', '009510', 'I', 8, 50, 50, 30, '001', 18),
    (9504, 95, '954', 9504, 1, '2028-03-06', '950003', '009510', 'I', 4, 50, 50, 30, '001', 18),
    (9504, 95, '954', 9504, 2, '2028-03-06', '950001', '009510', 'I', 10, 100, 100, 40, '001', 18);
INSERT INTO DokrZb (DokrZbID, Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Rok_Dosp, Sifra_Kup, Kasa, Toc200, Danok1, Danok2, Opis)
VALUES (9501, 95, 955, 9501, '2028-03-10', 15, '009510', 0, 1888, 288, 0, 'Zbirna 95');
INSERT INTO DokrZbSta (Sifra_OE, Sifra_Dok, Broj_Dok, Rbr, DokrID) VALUES (95, 955, 9501, 1, 9503), (95, 955, 9501, 2, 9504);
UPDATE Dokr SET DokrZbId = '9501' WHERE DokrID IN (9503, 9504);
-- The delivery notes of type 954 print as drafts on the dot-matrix printer (Obrazec S).
UPDATE TipDok SET Obrazec = 'S' WHERE Sifra_dok = 954;

-- Receipt 95/20/9505 of 950001 in two control series (K-9505-A 6 pieces, K-9505-B 4 pieces): its
-- identification cards (a-kalk, a unit that keeps expiry control).
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, DanDokCena, Kurs, Toc200) VALUES
    (9505, 95, 20, 9505, 'V', '2', '2028-03-01', 'N', 1, 472);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn, KontrSer) VALUES
    (9505, 95, '20', 9505, 1, '2028-03-01', '950001', 'V', 6, 40, 40, 40, '001', 18, 'K-9505-A'),
    (9505, 95, '20', 9505, 2, '2028-03-01', '950001', 'V', 4, 40, 40, 40, '001', 18, 'K-9505-B');

-- Foreign-currency invoice 95/110/9501 to 009510 (a-pec_dev_fra's packing list): 20 pieces of 950001
-- (0.4 kg each) of lot L-9501, 5 kg of 950003 of lot L-9502.
UPDATE KatArt SET Tezina = 0.4, BTezina = 0.5 WHERE Sifra_Art = '950001';
UPDATE KatArt SET Tezina = 1, BTezina = 1.1 WHERE Sifra_Art = '950003';
INSERT INTO DevFra (DevFraID, Sifra_oe, Sifra_dok, Broj_DevF, Datum_dok, Opis, KojaVal, Kurs, Sifra_Kup, Rok_Dosp, DevIznos)
VALUES (9501, 95, 110, 9501, '2028-03-12', 'izvoz 95', '978', 61.5, '009510', 30, 45);
INSERT INTO DevFraStavk (DevFraID, Sifra_Art, Kolic, DevCena, Uces, KontrSer) VALUES
    (9501, '950001', 20, 2, 0, 'L-9501'), (9501, '950003', 5, 1, 0, 'L-9502');

-- Foreign-currency order 95/60/9501 of 009510 (a-pec_devprofakt without values): 5 kg of 950003,
-- whose declaration D95 is for this buyer; D96 is another buyer's.
INSERT INTO DevNar (DevNarId, Sifra_oe, Sifra_Nar, Broj_DevN, Datum_Nar, Opis, KojaVal, Kurs, Sifra_Kup, Rok_Dosp, DevIznos)
VALUES (9501, 95, 60, 9501, '2028-03-11', 'ponuda 95', '978', 61.5, '009510', 15, 5);
INSERT INTO DevNarStavk (DevNarId, Sifra_Art, Kolic, DevCena, Uces) VALUES (9501, '950003', 5, 1, 0);
INSERT INTO DeklArt (Sifra_Art, Ozn, DeklTekst, ImeArt, Upatstvo) VALUES
    ('950003', 'D95', 'Svinsko meso, sveze', 'Meso 95', 'Da se cuva na 4 C'),
    ('950003', 'D96', 'Svinsko meso, za drug kupuvac', 'Meso 95', 'Da se cuva na 4 C');
INSERT INTO DeklArtKup (Sifra_Art, Ozn, Sifra_Kup) VALUES ('950003', 'D95', '009510'), ('950003', 'D96', '000001');

-- The accounts of the articles (Konfig konto_vo_kata D: the analytics of material documents by account).
UPDATE KatArt SET kto = '6600' WHERE Sifra_Art IN ('950001', '950009');
UPDATE KatArt SET kto = '6610' WHERE Sifra_Art IN ('950002', '950003');
