-- Seed of the service orders' consumption report (a-potr-servis): unit 68's order 68/1
-- (10.5.2024, client 000001, car 002001) with its parts as a requisition (type 50) linked to it
-- (DokRabNal): 3 pieces of sugar 001002 sold at 60, at a stored cost of 45.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (68, 'Servis 68', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Zatv, Opis, Sifra_Kup, ImeKlient, Garancija, Sifra_Proiz, Pomosen)
VALUES (68, 1, '2024-05-10 00:00:00', NULL, 'Zamena delovi', '000001', 'Petar', 'N', '002001', 'N');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (68, 50, 1, 'I', '1', 10, 0, '000001', '2024-05-10', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 68, 50, 1, 1, d.Datum_dok, '001002', '000001', 'I', 3, 60, 60, 45, 45, 0, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 68 AND d.Sifra_dok = 50;
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav)
SELECT d.DokrID, r.RabNalID, 68, d.Datum_dok, 'T' FROM Dokr d JOIN RabNal r ON r.Sifra_oeRab = 68 AND r.Broj_RabN = 1
WHERE d.Sifra_oe = 68 AND d.Sifra_dok = 50;

-- A group of brands (a-drg_podel1, the list of DrgPodel1 through sp_Matic_Pregled and lkp_DrgPodel1).
INSERT INTO DrgPodel1 (Sifra_Drg1, Ime_drg1) VALUES ('68', 'Brendovi 68');
