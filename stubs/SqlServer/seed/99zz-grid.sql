-- Stand-in seed of the reopened currency calculation (GridEscTests), all in unit 11:
-- calculation 11/132/1 of April 2027 with the supplier's invoice 11/802/1 on its tab "m-devusl"
-- (TipDevKalk U, 100 EUR at 61.5) and the customs document 11/802/2 on its tab "m-cardok"
-- (TipDevKalk C) with its cost lines Carina 800 and Spedicija 200 (DevCar, sp_PodigniDevCar).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (11, 'Uvoz 11', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('110001', 'Dobavuvac 11', 'Ulica 11', 'Graz', '', '', 'D');
INSERT INTO DevKalk (Sifra_oe, Sifra_Dok, Broj_kalk, Datum_dok, ECD, Opis, KojaVal, Kurs, Broj_dok)
VALUES (11, 132, 1, '2027-04-01', 'ECD-11', 'Uvoz 11', '978', 61.5, 1);
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva,
    Dev_Pobaruva, Kurs, KojaVal, Datum_Dok, Rok, Opis, Broj_Kalk, Sifra_DokDK, TipDevKalk)
VALUES (11, 802, 1, 'INV-11', 10, 0, '2027-04-01', '2200', '2', '110001', 0, 6150, 100, 61.5, '978', '2027-04-01', 0, 'Faktura za uvoz 11', 1, '132', 'U'),
    (11, 802, 2, 'CAR-11', 10, 0, '2027-04-01', '2200', '2', '110001', 0, 1000, 0, 0, '', '2027-04-01', 0, 'Carina za uvoz 11', 1, '132', 'C');
INSERT INTO DevCar (AnId, Opis, Iznos)
SELECT AnID, 'Carina', 800 FROM ANFINDOK WHERE Sifra_OE = 11 AND Sifra_Dok = 802 AND Broj_Dok = 2
UNION ALL SELECT AnID, 'Spedicija', 200 FROM ANFINDOK WHERE Sifra_OE = 11 AND Sifra_Dok = 802 AND Broj_Dok = 2;
