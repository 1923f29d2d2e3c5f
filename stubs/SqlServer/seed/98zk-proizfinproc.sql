-- Stand-in seed of the production and finance procedures (ProizFinProcTests), all in
-- unit 75: currency calculation 75/132/1 of March 2027 (its material document not yet posted) with
-- the supplier's invoice 75/802/1 stored with it (ANFINDOK Broj_Kalk 1, Sifra_DokDK 132), which
-- sp_PodigniAnFinDokDevKalk gives back when a-devkalk reopens the calculation.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (75, 'Uvoz 75', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('750001', 'Dobavuvac 75', 'Ulica 75', 'Graz', '', '', 'D');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (75, 132, 1, 'V', '2', '2200', '2027-03-01', 'Uvoz 75', 'N', 6150, 0, 0);
INSERT INTO DevKalk (Sifra_oe, Sifra_Dok, Broj_kalk, Datum_dok, ECD, Opis, KojaVal, Kurs, Broj_dok)
VALUES (75, 132, 1, '2027-03-01', 'ECD-75', 'Uvoz 75', '978', 61.5, 1);
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, BrojDok, Sifra_Nal, Broj_Nal, Datum_Nal, Kto, Sifra_Za, Sifra_Kup, Dolzi, Pobaruva,
    Dev_Pobaruva, Kurs, KojaVal, Datum_Dok, Rok, Opis, Broj_Kalk, Sifra_DokDK)
VALUES (75, 802, 1, 'INV-75', 10, 0, '2027-03-01', '2200', '2', '750001', 0, 6150, 100, 61.5, '978', '2027-03-01', 0, 'Faktura za uvoz 75', 1, '132');
-- A tractor (kind of machine 1) and its driver (workplace 1) of unit 75: realised sowing with them
-- (a-rab-oper-real2) is priced by the cost norm of 98b-troskovi.sql (sp_DajCenaNormPresmTros).
INSERT INTO Masini (Sifra_Mas, ImeMas, Linija, Sifra_Oe, Sifra_MasVid, Inv_Broj) VALUES ('75M1', 'Traktor 75', NULL, 75, 1, 'INV-751');
INSERT INTO Rabotnik (Sifra_Rab, ImeRab, Sifra_Oe, RabMesto) VALUES (751, 'Traktorist 75', 75, '1');
-- The log of the processing of a stock count (a-rpopis, ObrKnizPopis.ZapisiLog: sp_ZacuvajLogObrabPopis):
-- which count of which unit, its date, who processed it, the stock date and the kind of price taken.
CREATE TABLE LogObrabPopis (IDPopis INT, Sifra_OE INT, Datum_Popis DATETIME, Korisnik NVARCHAR(50), Datum_Zaliha DATETIME,
    KojaCena NVARCHAR(1), Datum_Obrab DATETIME DEFAULT (datetime('now', 'localtime')));
-- Service work order 75/1 of February 2027 whose parts requisition 75/50/1 is already posted (journal
-- 10/75): a-servis_rn_priem refuses to change it (SP_Daj_List_AzDok_RabNal names the document).
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Sifra_Kup, ImeKlient, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan)
VALUES (75, 1, '2027-02-01 00:00:00', '2027-02-01 00:00:00', '2027-02-10 00:00:00', 'Servis 75', '', 75, '2027-02-10 00:00:00',
    'N', 'N', 0, 0, '750001', 'Klient 75', 0, 0, 0, 0, 0);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (75, 50, 1, 'I', '1', 10, 75, '2027-02-02', 'Delovi za servis 75', 'N', 0, 0, 0);
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav)
SELECT d.DokrID, r.RabNalID, 75, '2027-02-02', 'T' FROM Dokr d, RabNal r
WHERE d.Sifra_oe = 75 AND d.Sifra_dok = 50 AND d.Broj_dok = 1 AND r.Sifra_oeRab = 75 AND r.Broj_RabN = 1;
