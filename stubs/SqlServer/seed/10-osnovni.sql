-- Stand-in for SQL Server: seed of the master data every area builds on (the schema is in
-- wtrg.sql): org unit 1, the document, journal and order types the jobs use, tariffs, groups and
-- subgroups with articles, units, the print settings row, one client, and the lookup-list
-- definitions (SITE1SIF) of these tables. Other areas add their rows in their own seed files.

-- Org unit 1, a wholesale warehouse (GolMal 'G') keeping goods and finance (SMatFin 'M').
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (1, 'Centrala', 'G', 'M', 'N', 'N', 'Skopje');

-- Document types. Vl_Izl: V in, I out; Plus_Minus: + the normal direction, - its reversal;
-- Sifra_Za: 1 for a buyer, 2 for a supplier; DaliFisc 'D' goes through the fiscal printer.
-- Zaokr_Suma_Dok: 10 + the decimals a document's total is rounded to; below 10 the total takes
-- Konfig's zaokr_fra (BazaTipDok.ZaokrSumaDok), 0 decimals when Konfig gives none.
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok) VALUES
    (10, 'Faktura', 10, 'FAKTURA', 'D', 'N', '+', 'I', '1', '1', 'D', 'N', 'N', 'D', 12),
    (20, 'Priemnica', 10, 'PRIEMNICA', 'D', 'N', '+', 'V', '1', '2', 'D', 'N', 'N', 'D', 12),
    (100, 'Smetka maloprodazba', 10, 'SMETKA', 'D', 'N', '+', 'I', '1', '1', 'N', 'N', 'D', 'D', 2),
    (801, 'Faktura kon kupuvac', 10, 'FAKTURA', 'N', 'N', '+', 'I', '1', '1', 'D', 'N', 'N', 'D', 2),
    (802, 'Faktura od dobavuvac', 10, 'FAKTURA', 'N', 'N', '+', 'V', '1', '2', 'D', 'N', 'N', 'D', 2),
    (991, 'Kusok po popis', 10, 'KUSOK', 'D', 'N', '+', 'I', '1', '1', 'N', 'N', 'N', 'D', 2),
    (992, 'Visok po popis', 10, 'VISOK', 'D', 'N', '+', 'V', '1', '2', 'N', 'N', 'N', 'D', 2);

-- Journal type 10 and the order types: a pro-forma invoice and a buyer's order.
INSERT INTO TipNal (Sifra_Nal, ImeNal, Knizi, SvojNal) VALUES (10, 'Nalog za knizenje', 'D', 'N');
INSERT INTO TipNarac (Sifra_Nar, ImeNar, Naslov, Plus_Minus, VlIzl, DaliVredn, DaliKolic, DaliDev, Dozv_Neg) VALUES
    (10, 'Profaktura', 'PROFAKTURA', '+', 'I', 'D', 'D', 'N', 'D'),
    (55, 'Naracka od kupuvac', 'NARACKA', '+', 'I', 'D', 'D', 'N', 'D');

-- Tariffs (VAT A 18%, B 5%), units, a brand, groups and subgroups.
INSERT INTO Tarifi VALUES ('001', 'DDV 18% (A)', 18), ('002', 'DDV 5% (B)', 5);
INSERT INTO DDVStapki VALUES ('2000-01-01 00:00:00', 18, 5);
INSERT INTO EdMeriList VALUES ('kg', 'kilogram', ''), ('kom', 'parce', ''), ('l', 'litar', '');
INSERT INTO Drugo2 (Sifra_2, Ime_2) VALUES (1, 'Domasno');
INSERT INTO Grupi (Sifra_Gr, Ime_Gr) VALUES ('001', 'Prehrana'), ('002', 'Pijaloci');
INSERT INTO Podgrupi (Sifra_Podg, Ime_Podg, Sifra_Gr) VALUES
    ('000001', 'Brasno i secer', '001'), ('000002', 'Sokovi', '002');

-- Articles: goods (SMatUsl 'M'), active, kept in stock, with their prices.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Nom) VALUES
    ('001001', 'Brasno T-400 1kg', 'kg', '002', '000001', 'M', 'D', 'D', 1, 38.5, 38.5, 55, 65, 65, 55, '5310000000012'),
    ('001002', 'Secer kristal 1kg', 'kg', '002', '000001', 'M', 'D', 'D', 1, 45, 45, 60, 70, 70, 60, '5310000000029'),
    ('002001', 'Sok portokal 1l', 'l', '001', '000002', 'M', 'D', 'D', 1, 50, 50, 75, 90, 90, 75, '5310000000036');

-- The buyer every area's documents use.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena) VALUES
    ('000001', 'Kupuvac', 'Ulica 1', 'Skopje', '', '4030000000001', 'D', '1');

-- Print settings of the forms (LogoID 0): no picture, two decimals.
INSERT INTO Logo (LogoID, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, DopTekst, PrikTezina)
VALUES (0, 'N', 'D', 'N', 'N', 2, 2, 'N', 'N', 'N', '', '', 'N', 'N', 'N', 'N', '', 'N');

-- Lookup lists (frmMatic) of these tables. A typed number filters the codes from it on (KIIME >= n),
-- so the codes kept as text with leading zeros are compared as numbers, as SQL Server compares them.
INSERT INTO SITE1SIF (KIME, CIME, sOpen, prefix, CIIME, KIIME, KOD) VALUES
    ('KATART', 'Artikli', 'SELECT TOP 1000 K.SIFRA_ART AS Sifra, K.IMEART AS Ime_na_artikal_________, K.EDMERA AS EdM, T.PROCOSN AS DDV_, K.DOGCENA AS Gol_cena FROM KatArt K LEFT OUTER JOIN Tarifi T ON K.Sifra_Tar = T.Sifra_Tar', '', 'K.IMEART', 'CAST(K.SIFRA_ART AS INTEGER),', ''),
    ('KOMINT', 'Komintenti', 'SELECT Sifra_Kup AS Sifra, ImeKup AS Ime_na_komintent________, SMesto AS Mesto_______ FROM Komint', '', 'ImeKup', 'CAST(Sifra_Kup AS INTEGER),', ''),
    ('ORGED', 'Organizacioni edinici', 'SELECT Sifra_OE AS Sifra, ImeOrg AS Ime_______________ FROM OrgEd', '', 'ImeOrg', 'Sifra_OE,', ''),
    ('TIPDOK', 'Tipovi dokumenti', 'SELECT Sifra_Dok AS Sifra, ImeDok AS Ime_______________ FROM TipDok', '', 'ImeDok', 'Sifra_Dok,', ''),
    ('TIPNAL', 'Tipovi nalozi', 'SELECT Sifra_Nal AS Sifra, ImeNal AS Ime_______________ FROM TipNal', '', 'ImeNal', 'Sifra_Nal,', ''),
    ('TIPNARAC', 'Tipovi naracki', 'SELECT Sifra_Nar AS Sifra, ImeNar AS Ime_______________ FROM TipNarac', '', 'ImeNar', 'Sifra_Nar,', ''),
    ('TARIFI', 'Tarifi', 'SELECT Sifra_Tar AS Sifra, ImeTar AS Ime_______________, ProcOsn AS DDV_ FROM Tarifi', '', 'ImeTar', 'CAST(Sifra_Tar AS INTEGER),', ''),
    ('GRUPI', 'Grupi', 'SELECT Sifra_Gr AS Sifra, Ime_Gr AS Ime_______________ FROM Grupi', '', 'Ime_Gr', 'CAST(Sifra_Gr AS INTEGER),', ''),
    ('PODGRUPI', 'Podgrupi', 'SELECT Sifra_Podg AS Sifra, Ime_Podg AS Ime_______________, Sifra_Gr AS Grupa FROM Podgrupi', '', 'Ime_Podg', 'CAST(Sifra_Podg AS INTEGER),', ''),
    ('EDMERILIST', 'Edinici merki', 'SELECT EdMera AS Sifra, ImeEdMera AS Ime_______________ FROM EdMeriList', '', 'ImeEdMera', 'EdMera,', '');
