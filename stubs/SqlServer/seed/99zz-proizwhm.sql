-- Stand-in seed of the production receipts and phases, warehouse expiry, pallets and
-- status), unit 17 "Proizvodstvo 17".
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (17, 'Proizvodstvo 17', 'G', 'M', 'N', 'N', 'Skopje');

-- Work order 17/171: 50 loaves of bread made and received in unit 17, open, by process 91 (bread:
-- phases 91 and 92, seed/98c-planreal.sql). a-priem-proiz lists it as the receiving unit's order,
-- a-rabnal-pp-fazi as the unit's.
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Dog, Datum_Rok, Opis, Zabel, Sifra_OePrim, Dat_Ocek_Zatv,
    Pomosen, ImaDDV, FixTrosoci, Pom_Km, Sifra_Proiz, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan, Sifra_PProces)
VALUES (17, 171, '2026-12-01 00:00:00', '2026-12-01 00:00:00', '2026-12-20 00:00:00', 'Leb 17', '', 17, '2026-12-20 00:00:00',
    'N', 'N', 0, 0, NULL, 0, 0, 0, 0, 0, 91);
INSERT INTO StaRabNal (RabNalID, Sifra_Art, Kolic, Cena, KontrSer, Kolic_Repro, Proizv_EdVreme, Potros_EdVreme, Sir_Hilz, Opis_StaRab,
    Proc_Proiz_Od_Repro, Proc_Skart_Plan, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Ozn_Dekl, Alt_Kolic)
SELECT RabNalID, '003001', 50, 20, '', 0, 0, 0, 0, '', 0, 0, 0, 0, 0, '', 0 FROM RabNal WHERE Sifra_oeRab = 17 AND Broj_RabN = 171;

-- Receipt 17/20/1701 (1.12.2026) from supplier 000002: material items (Stavr) 10 kg of flour and
-- 6 l of juice, and their warehouse items (MagStavr) on location P-17, status 1, with the expiry
-- written as the program writes it (yymmdd): the flour's lot L-1701 expired on 1.1.2020, the
-- juice's lot L-1702 keeps to 31.12.2099 on pallet 017000000000000017.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Sifra_nal, Datum_dok, DanDokCena, Pec_Fisc, Kurs, Toc200)
VALUES (17, 20, 1701, 'V', '2', '000002', 10, '2026-12-01', 'N', 0, 1, 745);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, PTar, DanDokCena)
SELECT d.DokrID, 17, '20', 1701, s.Rbr, '2026-12-01', s.Art, '000002', 'V', s.Kolic, s.Cena, s.Cena, s.Cena, '002', 'N'
FROM Dokr d JOIN (SELECT 1 AS Rbr, '001001' AS Art, 10 AS Kolic, 38.5 AS Cena UNION ALL SELECT 2, '002001', 6, 60) s
WHERE d.Sifra_oe = 17 AND d.Sifra_dok = 20 AND d.Broj_dok = 1701;
INSERT INTO SSCC (SSCC_Oznaka, Upotreben, Datum) VALUES ('017000000000000017', '', '2026-12-01 00:00:00');
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr, Sifra_KatStatus, Lokacija, RokRed, SSCC_Oznaka, WHMSys, Sifra_Oe_WHM)
SELECT d.DokrID, m.Rbr, 17, 'V', m.Art, m.Kolic, 0, m.Lot, '1', 'P-17', m.Rok, m.SSCC, 'D', 17
FROM Dokr d JOIN (SELECT 1 AS Rbr, '001001' AS Art, 10 AS Kolic, 'L-1701' AS Lot, '200101' AS Rok, NULL AS SSCC
                  UNION ALL SELECT 2, '002001', 6, 'L-1702', '991231', '017000000000000017') m
WHERE d.Sifra_oe = 17 AND d.Sifra_dok = 20 AND d.Broj_dok = 1701;
-- The pallets' pick-list (frmMatic "SSCC": a-magstavr's F12 on the pallet, the pallet field's list):
-- the mark, whether it is used and when it was given out.
INSERT OR IGNORE INTO SITE1SIF (KIME, CIME, sOpen, prefix, CIIME, KIIME, KOD) VALUES
    ('SSCC', 'SSCC paleti', 'SELECT SSCC_Oznaka AS Sifra_____________, Upotreben AS Upotr, Datum AS Datum_____ FROM SSCC', '', 'SSCC_Oznaka', 'SSCC_Oznaka,', '');
