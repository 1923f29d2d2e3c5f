-- Stand-in seed for the finance processing of issue 20 (FinObrTests), all in unit 61.
-- The average purchase price of a group of units (ObrFinRazl in mode G, a-upr-grupa: Konfig
-- moze_grp_pros D lets the screen stay open; SP_NajdiFinRazl_Grupa): group PROS61 holds unit 61,
-- which received 10 kg of 001002 at 40 and 10 at 60 in March 2024 and sent out 10 at 40, so at the
-- group's average of 50 the goods sent out cost 100 more.
UPDATE Konfig SET moze_grp_pros = 'D';
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (61, 'Finansiska obrabotka', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('PROS61', 'Prosek 61', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('PROS61', 61);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (61, 20, 1, 'V', '2', 10, 1, '2024-03-02', 'N', 0), (61, 20, 2, 'V', '2', 10, 1, '2024-03-05', 'N', 0),
       (61, 10, 1, 'I', '1', 10, 1, '2024-03-10', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT DokrID, 61, Sifra_dok, Broj_dok, 1, Datum_dok, '001002', VlIzl, 10, CASE Broj_dok WHEN 2 THEN 60 ELSE 40 END,
       CASE Broj_dok WHEN 2 THEN 60 ELSE 40 END, CASE Broj_dok WHEN 2 THEN 60 ELSE 40 END, CASE Broj_dok WHEN 2 THEN 60 ELSE 40 END, 5, '002', 0, 'N'
FROM Dokr WHERE Sifra_oe = 61;

-- The exchange differences of the ledger's own foreign-currency postings (ObrKursniRazl with
-- "samo sint", a-kursnirazl: sp_KursniRazlikiGLK): journal 10/61 of 2024 holds unit 61's debt of
-- 100 EUR on account 61200 booked at 61.3 (6130); at the 61.5 of the exchange list it is worth 6150.
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('61200', 'Devizni obvrski 61', '612');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (10, 61, '2024-12-31');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Sifra_OE, Kto_Anal, Dolzi, Pobaruva, Dev_Dolzi, Dev_Pobaruva, Kurs, KojaVal, OdKade, RbrNalog, Opis)
VALUES (10, 61, '2024-12-31', '2024-12-31', 61, '61200', 0, 6130, 0, 100, 61.3, '978', 'A', 1, 'Devizna obvrska 61');
