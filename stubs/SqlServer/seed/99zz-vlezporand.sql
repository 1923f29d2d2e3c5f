-- Meat processing in a second plant (a-vlezporand with a plant typed in place of the default DISTM):
-- plant KLAN2 of unit 504, which on 21.11.2025 delivered 30 half carcasses of 600 kg (504/81/1),
-- with no yield percentage yet.
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna, DaliPogon) VALUES ('KLAN2', 'Klanica 2', 'D', 'D');
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (504, 'Klanica 2', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('KLAN2', 504);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (504, 81, 1, 'I', '1', 10, 0, NULL, '2025-11-21', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Alt_Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena, Proc_Rand)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, '005002', NULL, 'I', 600, 30, 170, 0, 0, 0, 5, '002', 0, 'N', 0
FROM Dokr d WHERE d.Sifra_oe = 504 AND d.Sifra_dok = 81 AND d.Broj_dok = 1;
