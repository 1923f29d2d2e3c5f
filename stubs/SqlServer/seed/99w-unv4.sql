-- Stand-in for SQL Server, the helper procedures (Unv*.vb) behind the screens' Konfig switches
-- (Unv4OpcTests): unit 5 and its rows.
-- Unit 5 takes the planned prices into its documents (OrgEd.Vleci_PlanskaC D) and belongs to group
-- GR05, whose planned price of 050001 is 64.50 without VAT from 2024 (an older one of 2023 at 60).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad, Vleci_PlanskaC)
VALUES (5, 'Edinica 5', 'G', 'M', 'N', 'N', 'Skopje', 'D');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Danocen, Aktiven) VALUES
    ('000501', 'Kupuvac 5', 'Ulica 5', 'Skopje', '4030000000501', 'D');
-- Articles 050001 and 050002 are of style 050001 (KatArt.alt_ime2 with Konfig dalistil; the style
-- itself is put in by the test that needs it, so that the style lists elsewhere stay as they are);
-- 050003 has no style.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, alt_ime2, Datum_Art_Poc, Datum_Cena) VALUES
    ('050001', 'Kosula 5 bela', 'kom', '002', '000001', 'M', 'D', 0, 50, 80, 80, 94.4, '050001', '2024-01-01 00:00:00', '2024-01-01 00:00:00'),
    ('050002', 'Kosula 5 sina', 'kom', '002', '000001', 'M', 'D', 0, 50, 80, 80, 94.4, '050001', '2024-01-01 00:00:00', '2024-01-01 00:00:00'),
    ('050003', 'Pantaloni 5', 'kom', '002', '000001', 'M', 'D', 0, 70, 100, 100, 118, NULL, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
CREATE TABLE IF NOT EXISTS SGrOrg (Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sifra_OE INT);
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna, ZaedPlanCeni) VALUES ('GR05', 'Grupa 5', 'D', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR05', 5);
INSERT INTO CeniPlanski (Sif_GrOrg, Vazi_Od, Sifra_Art, Cena, DanCena) VALUES
    ('GR05', '2023-01-01 00:00:00', '050001', 60, 'N'),
    ('GR05', '2024-01-01 00:00:00', '050001', 64.5, 'N');
-- Beer 050003 goes with the deposit crate of group D05: crate 050004 at a deposit of 1.50
-- (DepozAmb; a-matdok with Konfig DepozAmb_Dali).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, Datum_Art_Poc, Datum_Cena) VALUES
    ('050004', 'Gajba 5', 'kom', '002', '000001', 'M', 'D', 0, 1.5, 1.5, 1.5, 1.77, '2024-01-01 00:00:00', '2024-01-01 00:00:00'),
    ('050005', 'Uvozen artikl 5', 'kom', '002', '000001', 'M', 'D', 0, 100, 150, 150, 177, '2024-01-01 00:00:00', '2024-01-01 00:00:00');
UPDATE KatArt SET Sif_Depoz_Amb = 'D05', ImeArt = 'Pivo 5' WHERE Sifra_Art = '050003';
INSERT INTO DepozAmb (Sif_Depoz_Amb, Sifra_Art, Cena_Depoz_Amb) VALUES ('D05', '050004', 1.5);
-- 050006 is the article entered last that holds a declaration (a-katart F4 offers it to copy from).
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, kolkudrg, Nabavna, Cena, DogCena, MalCena, DeklArt, Datum_Art_Poc, Datum_Cena) VALUES
    ('050006', 'Kosula 5 deklarirana', 'kom', '002', '000001', 'M', 'D', 0, 50, 80, 80, 94.4, 'Sostav: 100% pamuk', '2024-01-01 00:00:00', '2024-01-01 00:00:00');
-- Supplier 000501 delivers 050005 at 120 less 10 % from 2024 (purchase price list, a-sm-cenartnab;
-- an order's "whole assortment" with Konfig DM5).
INSERT INTO SMCenArtNab (Sifra_Art, SMCenArtNab_Ime, CenaNab, Vazi_Od, Aktiven, Sifra_Kup, RabatProc1)
VALUES ('050005', 'Dobavuvac 5', 120, '2024-01-01 00:00:00', 'D', '000501', 10);
-- Client 000501 has its own code for 050001 only (SifKupArt; a-matdok with Konfig alt_sifri_kom_se_dozv
-- asks before an item of another article goes on its outgoing document).
INSERT INTO SifKupArt (Sifra_Kup, Sifra_art, Sifra_Art_Kup, Prik_Fakt) VALUES ('000501', '050001', 'K5-1', 'N');
-- A user-defined report of the clients list (a-pregkomint's choice "Komintenti 5", on the list's own
-- grid layout sp_PregledKomint): it sends the list's procedure @KFPodN 'N' besides the screen's
-- filters and titles the window (Unv4OpcTests: sp_Daj_UDFStavki).
INSERT INTO UDFIzv (Meni, Naslov, Procedura, XML) VALUES ('a-pregkomint', 'Komintenti 5', 'sp_PregledKomint', 'sp_PregledKomint');
INSERT INTO UDFStavki (XML, Rbr, Procedura, Param, VrednParam, TipParam, Naslov)
VALUES ('sp_PregledKomint', 1, 'sp_PregledKomint', 'KFPodN', 'N', 'TX', 'Komintenti na edinica 5');
-- Unit 5 keeps 3 of 050001 at location A-01, lot L5-1, status 1 in its warehouse (receipt 5/20/9001's
-- warehouse item; Unv4OpcTests: a-magstavr with Konfig poc_dat_whm10 refuses taking 4 out, sp_DajWhmSost).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (5, 20, 9001, 'V', '2', 10, 0, '2026-12-01', 'N', 0);
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Sifra_KatStatus, Lokacija, RokRed, WHMSys, Sifra_Oe_WHM)
SELECT d.DokrID, 1, 5, 'V', '050001', 3, 0, 'L5-1', '1', 'A-01', '271231', 'D', 5 FROM Dokr d WHERE d.Sifra_oe = 5 AND d.Sifra_dok = 20 AND d.Broj_dok = 9001;
-- Client 000501's order 5/10/9001 for 2 of 050001, waiting; the unit keeps 3 of it at A-02, lot L5-2
-- (Unv4OpcTests: a-magstavr with Konfig poc_dat_whm10 takes the order over and ties it to the
-- document on saving, sp_Vrzi_Nar_Dokr).
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Dat_Ocek, Stat_Nar, Toc200, DanDokCena, DanMagCena, Kurs, Uces, Rok)
VALUES (5, 10, 9001, '000501', '2026-12-10', '2026-12-20', 'N', 0, 'N', 'N', 1, 0, 0);
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, EdMera)
SELECT NarID, 1, '050001', 2, 100, 100, 18, '001', 0, 'N', 'N', 'kom' FROM Naracki WHERE Sifra_oe = 5 AND Sifra_nar = 10 AND Broj_nar = 9001;
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Sifra_KatStatus, Lokacija, RokRed, WHMSys, Sifra_Oe_WHM)
SELECT d.DokrID, 2, 5, 'V', '050001', 3, 0, 'L5-2', '1', 'A-02', '271231', 'D', 5 FROM Dokr d WHERE d.Sifra_oe = 5 AND d.Sifra_dok = 20 AND d.Broj_dok = 9001;
