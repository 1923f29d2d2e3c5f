-- Stand-in seed for the distribution branch of automatic accounting (AvtRasprTests, Konfig zemjod
-- D and TipDRaspr listing type 700, set and reset by the tests), all in unit 70: documents of a
-- listed type carry their distribution rows (DokRaspr: division, cost centre, quantity; MaskDokr's
-- NorrelorDokRasprGrid, sp_ZacivajDokRaspr, sp_PodigniDokRaspr, sp_BrisiDokRaspr), and a-azurdok
-- splits each posting of an account kept by division by those rows' quantities.
CREATE TABLE DokRaspr (DokRasprID INTEGER PRIMARY KEY AUTOINCREMENT, DokrID INT, Sifra_Div INT, Sifra_TrosM INT,
    Kolicina DECIMAL(18,4) NOT NULL DEFAULT 0, BrMarkica NVARCHAR(30));
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (70, 'Raspredelba po divizii', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('KNIZ70', 'Knizenje 70', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('KNIZ70', 70);
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (701, 'Nasad 701'), (702, 'Nasad 702');
-- Type 700 (receipt, document group RASPR70): the goods' value on 70600, kept by division (Anal
-- DetalDiv D), the VAT on 1300 and the supplier's total on the document's account 2200.
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint, DetalDiv) VALUES ('70600', 'Materijal po nasadi 70', '660', 'D');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('700001', 'Dobavuvac 70', 'Ulica 70', 'Skopje', '', '', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('700001', 'Gjubrivo 70', 'kg', '001', '000001', 'M', 'D', 'D', 1, 100, 100, 100, 100, 100, 100);
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Sif_GrDok, KoeKto, Zaokr_Suma_Dok) VALUES
    (700, 'Priemnica po nasadi 70', 10, 'PRIEMNICA', 'D', 'N', '+', 'V', '1', '2', 'D', 'N', 'N', 'D', 'RASPR70', '2200', 12);
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos, Kto_OdDok, Po_Art_Kto) VALUES
    ('KNIZ70', 'RASPR70', 1, 10, '70600', 'D', '0 dok-netobezddv', 'N', 'N'),
    ('KNIZ70', 'RASPR70', 2, 10, '1300', 'D', '2 dok-ddv', 'N', 'N'),
    ('KNIZ70', 'RASPR70', 3, 10, '2200', 'P', '9 fin-iznos', 'D', 'N');
