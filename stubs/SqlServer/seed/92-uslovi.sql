-- Stand-in seed of issue 23 (prices and conditions, credit limits, collective invoices and
-- deliveries, packaging deposit, consignment, points of sale): the tables those screens keep and
-- the few rows they need beyond 10-osnovni.sql.

-- A client's price list (MaskCenovnik, a-vnes_cenpokomint): one row per client and article, read
-- back by sp_PreglCenovnik and by the documents' price lookup SP_PodigniCenovnik.
CREATE TABLE Cenovnik (
    Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Cena DECIMAL DEFAULT 0, SpeCena DECIMAL DEFAULT 0, Popust DECIMAL DEFAULT 0,
    SpePopust DECIMAL DEFAULT 0, PocDatum DATETIME, KrajDatum DATETIME, KojCenovnik, Aktiven,
    SImeVal, PopustGot DECIMAL DEFAULT 0, DanCeni, PRIMARY KEY (Sifra_Kup, Sifra_Art));
-- Changes of a stored price (SP_ZacuvajCenovnikH): the new and the old values, when and by whom.
CREATE TABLE CenovnikH (
    Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Cena DECIMAL, StaraCena DECIMAL, SpeCena DECIMAL, StaraSpeCena DECIMAL, Popust DECIMAL,
    StarPopust DECIMAL, SpePopust DECIMAL, StarSpePopust DECIMAL, PocDatum DATETIME,
    KrajDatum DATETIME, KojCenovnik, Aktiven, SImeVal, StarSImeVal, PopustGot DECIMAL,
    StarPopustGot DECIMAL, DanCeni, StarDanCeni, Datum DATETIME, Korisnik);

-- The buyer's agreed price of sugar: 58 instead of the catalogue's 60, 2 % off.
INSERT INTO Cenovnik (Sifra_Kup, Sifra_Art, Cena, SpeCena, Popust, SpePopust, KojCenovnik, Aktiven, PopustGot, DanCeni)
VALUES ('000001', '001002', 58, 0, 2, 0, '', 'D', 0, 'N');

-- Credit limits of a client per division (MaskKomLimitDiv, a-komlimitdiv) and every change of them
-- (sp_ZacuvajKomLimitDivArh: V new, I changed, B deleted).
CREATE TABLE KomLimitDiv (Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Div INT, Iznos DECIMAL DEFAULT 0,
    PRIMARY KEY (Sifra_Kup, Sifra_Div));
CREATE TABLE KomLimitDivArh (Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Div INT, Iznos DECIMAL, Kod,
    Datum DATETIME, Korisnik);
-- Two sales divisions and a client with a credit limit of 10000 (Komint.Limit_Dolzi), which the
-- division limits may not exceed together.
INSERT INTO Divizii (Sifra_Div, ImeDiv) VALUES (71, 'Prodazba Sever'), (72, 'Prodazba Jug');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, Limit_Dolzi) VALUES
    ('000071', 'Kupuvac so limit', 'Ulica 71', 'Bitola', '', '4030000000071', 'D', '1', 10000);
INSERT INTO KomLimitDiv (Sifra_Kup, Sifra_Div, Iznos) VALUES ('000071', 71, 6000);
INSERT INTO KomLimitDivArh (Sifra_Kup, Sifra_Div, Iznos, Kod, Datum, Korisnik) VALUES ('000071', 71, 6000, 'V', '2026-12-01 09:00:00', 'operator');

-- Contract price lists (MaskCenovnikDog, a-vnes_cenpokomint_dog): a contract of a client (or of a
-- client type; the other one is 999000 / ALL) with its period and terms, and its articles.
CREATE TABLE CenDog (
    Sifra_Kup NVARCHAR(10) COLLATE NOCASE, TipKup NVARCHAR(11) COLLATE NOCASE, DogBr NVARCHAR(20) COLLATE NOCASE,
    Tip_Cenovnik, PocDatum DATETIME, KrajDatum DATETIME, Rok_Dosp INT, Prioritet INT, Aktiven, NaslovDok,
    OpisDog, Sifra_Pat INT, IznosDog DECIMAL, PRIMARY KEY (Sifra_Kup, TipKup, DogBr));
CREATE TABLE CenDogSta (
    Sifra_Kup NVARCHAR(10) COLLATE NOCASE, TipKup NVARCHAR(11) COLLATE NOCASE, DogBr NVARCHAR(20) COLLATE NOCASE,
    Rbr INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Cena DECIMAL, DanCena, Uces DECIMAL, Kolic_Dog DECIMAL,
    AktivenSta, Opis_Cena);
-- The buyer's contract of the year: juice at 73 up to 1000 l, payment in 30 days.
INSERT INTO CenDog (Sifra_Kup, TipKup, DogBr, Tip_Cenovnik, PocDatum, KrajDatum, Rok_Dosp, Prioritet, Aktiven, NaslovDok, OpisDog)
VALUES ('000001', 'ALL', 'D-26/0', 'I', '2026-01-01', '2026-12-31', 30, 1, 'D', 'Dogovor 2026', '');
INSERT INTO CenDogSta (Sifra_Kup, TipKup, DogBr, Rbr, Sifra_Art, Cena, DanCena, Uces, Kolic_Dog, AktivenSta, Opis_Cena)
VALUES ('000001', 'ALL', 'D-26/0', 0, '002001', 73, 'N', 0, 1000, 'D', '');
