-- Stand-in seed for the finance reports (FinIzvTests): client 004601 (Partner 46),
-- buyer and supplier at once, with documents of unit 46 in June 2026, journal 40/1: its invoice
-- F-4601 of 1180 (180 VAT, due in 30 days) of which 300 is paid, the supplier's invoice D-46 of 472
-- (72 VAT) to it, and compensation 4601 closing 100 of each. Open: 780 owed to us, 372 owed by us.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('004601', 'Partner 46', 'Ulica 46', 'Ohrid', '', '4030000000046', 'D');
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva, Datum_Dok, Rok, Danok1, Opis) VALUES
    (46, 801, 1, 'F-4601', 40, 1, '2026-06-10', '1200', '1', '004601', 1180, 0, '2026-06-10', 30, 180, 'Faktura 4601'),
    (46, 803, 1, '', 40, 1, '2026-06-15', '1200', '1', '004601', 0, 300, '2026-06-15', 0, 0, 'Uplata po F-4601'),
    (46, 802, 1, 'D-46', 40, 1, '2026-06-12', '2200', '2', '004601', 0, 472, '2026-06-12', 15, 72, 'Faktura od Partner 46');
INSERT INTO Zatv (AnId1, AnId2, Iznos, Iznos_Dev)
SELECT p.AnID, f.AnID, 300, 300 FROM ANFINDOK p, ANFINDOK f
WHERE p.Sifra_OE = 46 AND p.Sifra_Dok = 803 AND p.Broj_Dok = 1 AND f.Sifra_OE = 46 AND f.Sifra_Dok = 801 AND f.Broj_Dok = 1;
INSERT INTO Kompenz (Broj_Komp, Opis, Sifra_Kup, Datum_Komp, Datum_Do, KtoKup, KtoDob) VALUES (4601, 'Kompenzacija 46', '004601', '2026-06-20', '2026-06-20', '1200', '2200');
INSERT INTO KompStav (Broj_Komp, Sifra_oe, Sifra_dok, Broj_dok, BrojDok, Datum_dok, Dolzi, Pobaruva) VALUES
    (4601, 46, 801, 1, 'F-4601', '2026-06-10', 100, 0),
    (4601, 46, 802, 1, 'D-46', '2026-06-12', 0, 100);
