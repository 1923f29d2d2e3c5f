-- Stand-in for SQL Server: seed of the processing and printing screens of part obr2 (issue 40,
-- Obr2OpcTests) in unit 51 (seed/98m-stt.sql's Magacin 51), from May 2028 on, with its own clients
-- 0051xx and articles 51xxxx.

INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, Ziro, Banka) VALUES
    ('005101', 'Platec Obr2', 'Ul. 51', 'Skopje', '', 'D', 'D', '1', '300-0000051001-01', 'Komercijalna banka'),
    ('005102', 'Primac Edno', 'Ul. 52', 'Bitola', '', 'D', 'D', '1', '210-0000051002-02', 'Tutunska banka'),
    ('005103', 'Primac Dve', 'Ul. 53', 'Ohrid', '', 'D', 'D', '1', '200-0000051003-03', 'Stopanska banka');

-- a-virman's bank exports (Konfig ExpVirZaBanka, sp_ExpVirKom/Tut/Sto): 005101 paid 005102 twice
-- (100 and 250.50) and 005103 once (40) from its account at Komercijalna banka (300) in May 2028,
-- and 005102 paid 005103 75 from Tutunska banka (210).
INSERT INTO Virmani (Sifra_Virman, Sifra_Nal, Sifra_Prim, Pov_Nal, Pov_Prim, Banka_Nal, Banka_Prim, Ska_Nal, Ska_Prim, Iznos, Cel, Sifra, Nacin, Dat_Dok, Dat_Val, Sifra_Oe) VALUES
    ('PP30', '005101', '005102', '', '51-1', 'Komercijalna banka', 'Tutunska banka', '300-0000051001-01', '210-0000051002-02', 100, 'Faktura 51-1', '930', '1', '2028-05-03', '2028-05-03', 51),
    ('PP30', '005101', '005102', '', '51-2', 'Komercijalna banka', 'Tutunska banka', '300-0000051001-01', '210-0000051002-02', 250.5, 'Faktura 51-2', '930', '1', '2028-05-04', '2028-05-04', 51),
    ('PP30', '005101', '005103', '', '51-3', 'Komercijalna banka', 'Stopanska banka', '300-0000051001-01', '200-0000051003-03', 40, 'Faktura 51-3', '930', '1', '2028-05-05', '2028-05-05', 51),
    ('PP30', '005102', '005103', '', '51-4', 'Tutunska banka', 'Stopanska banka', '210-0000051002-02', '200-0000051003-03', 75, 'Faktura 51-4', '930', '1', '2028-05-05', '2028-05-05', 51);
