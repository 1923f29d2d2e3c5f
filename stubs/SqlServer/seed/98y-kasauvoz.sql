-- Stand-in for SQL Server, seed part: the register's other files of a-raskn (ObrRasknKasa: count
-- sheets, orders, fiscal turnover, card holders' turnover, sales by serial number), in unit 63
-- of their own, with days of 2027. The tables the files are loaded into (BULK INSERT on the
-- server) that stay: TmpLPopM and TmpProdKontrSer; ##TmpNarac, ##TmpFisk and ##TmpKartKorProm
-- are made by their procedures (the program drops them after each file).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad, Sifra_Mark)
VALUES (63, 'Kasa Jug', 'M', 'M', 'N', 'N', 'Bitola', 63);

-- Count sheets (WPopi*.txt): unit, sheet, day, article, quantity counted. Unit 63's count of
-- 10.4.2027 is open; sheet 1 of it is stored already.
CREATE TABLE TmpLPopM (Sifra_OE INT, Broj INT, Datum DATETIME, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Kolic DECIMAL(18,4));
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Sifra_dokK, Sifra_dokV, Broj_dok_k, Broj_dok_v)
VALUES (63, 63, '2027-04-10', 'Popis kasa jug', 'N', 'N', 'N', 991, 992, 0, 0);
INSERT INTO LPopis (IDPopis, Broj, Rbr, Sifra_art, Popis) VALUES (63, 1, 1, '001001', 3);

-- The fiscal printers' daily turnover by unit, day and register (BazaFiskProm).
CREATE TABLE FiskProm (Sifra_OE INT, Datum_Dok DATETIME, BrKasa INT, Tar1 DECIMAL(18,2), Tar2 DECIMAL(18,2), Tar0 DECIMAL(18,2),
    Gotovina DECIMAL(18,2), Cek DECIMAL(18,2), Kredit DECIMAL(18,2), POsn1 DECIMAL(9,2), POsn2 DECIMAL(9,2), Br_Smetki INT, Linii INT,
    Promet DECIMAL(18,2), Predadeno DECIMAL(18,2), Pocetno DECIMAL(18,2), OstVoKasa DECIMAL(18,2), Dr_Izlezi DECIMAL(18,2),
    Danok1 DECIMAL(18,2), Danok2 DECIMAL(18,2), RacenVnes NCHAR(1));

-- Card holders' turnover (WKart*.txt): the club's part of what the holder owes (KlubDolzi, the
-- files with that column); holder 63000001 of unit 63, client 63001 (no client's card lists it).
ALTER TABLE KartProm ADD COLUMN KlubDolzi DECIMAL(18,2) DEFAULT 0;
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup)
VALUES (63, '63000001', 'Ana Jugova', 'Bitola', '0101980455001', 'D', 5000, '63001');

-- Sales by serial number (WGB*.txt): market, day (as the file has it), article, serials, price, quantity.
CREATE TABLE ProdKontrSer (Sifra_Mark INT, Datum, Sifra_Art NVARCHAR(20) COLLATE NOCASE, KontrSer1 NVARCHAR(30), KontrSer2 NVARCHAR(30),
    Cena DECIMAL(18,4), Kolic DECIMAL(18,4));
CREATE TABLE TmpProdKontrSer (Sifra_Mark INT, Datum, Sifra_Art NVARCHAR(20) COLLATE NOCASE, KontrSer1 NVARCHAR(30), KontrSer2 NVARCHAR(30),
    Cena DECIMAL(18,4), Kolic DECIMAL(18,4));
