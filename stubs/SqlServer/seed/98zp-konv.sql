-- Stand-in seed of the date round trips (KonvEkraniTests), in unit 79: buyer 790001 owes
-- invoice F-100 (79/10/1) of 1 December 2026 and is owed receipt P-101 (79/20/1) of 14 December;
-- a-komp_sost proposes to offset the two.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (79, 'Konverzii 79', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('790001', 'Kupuvac 79', 'Ulica 79', 'Skopje', '', '', 'D');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Identif_Br, Sifra_Kup, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok) VALUES
    (79, 10, 1, 'I', '1', 'F-100', '790001', '2026-12-01', 'Faktura 79', 'N', 100, 0, 0),
    (79, 20, 1, 'V', '2', 'P-101', '790001', '2026-12-14', 'Priemnica 79', 'N', 100, 0, 0);
-- The user-defined reports of the report screens by menu code (sp_Daj_UDFIzv); none are kept.
CREATE TABLE UDFIzv (Meni NVARCHAR(50), Naslov NVARCHAR(100), Procedura NVARCHAR(100), XML NVARCHAR(200));
