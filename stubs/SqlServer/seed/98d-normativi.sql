-- Issue 22: production norms, milk purchase and packaging records (NormativiTests).
-- Purchase price lists of milk (a-cenovnikotkup, a-preglcenovnikotkup): per article and start
-- date, one row per fat level (Vrednost1) with its price, and per protein level (Vrednost2) with
-- Cena2. Stored: raw milk 004001 from 01.12.2026, fat 3.5 at 30 and 4.0 at 33, protein 3.0 at 2.
CREATE TABLE CenovnikOtkup (
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, Vazi_Od DATE, Vrednost1 DECIMAL(18,4), Cena DECIMAL(18,4),
    Vrednost2 DECIMAL(18,4), Cena2 DECIMAL(18,4), DanCena NVARCHAR(1)
);
INSERT INTO CenovnikOtkup VALUES ('004001', '2026-12-01', 3.5, 30, 3.0, 2, 'N'), ('004001', '2026-12-01', 4.0, 33, 0, 0, 'N');

-- Milk purchase of October 2025 (a-pregl-merenja_za_art, a-pregmlek, a-pec_presm_otkup,
-- a-otkbeleska): supplier 000980 brought raw milk 004001 to the purchase unit 301 on 06.10.2025
-- (intake receipt 301/88/980, 120 l, fat 3.9) and 20.10.2025 (301/88/981, 80 l, fat 4.1), at 31 a
-- litre; both are in the collective purchase note 301/2/980 of 20.10.2025 (200 l, 5 % flat rate).
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('000980', 'Kooperant Petrov', 'Selo 1', 'Kumanovo', '', '', 'D');
INSERT INTO MerenjaZaArt VALUES ('000980', '2025-10-06', '004001', 3.9, 3.3), ('000980', '2025-10-20', '004001', 4.1, 3.4);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (301, 2, 980, 'V', '2', 10, 0, '000980', '2025-10-20', 'N', 0),
       (301, 88, 980, 'V', '2', 10, 0, '000980', '2025-10-06', 'N', 0),
       (301, 88, 981, 'V', '2', 10, 0, '000980', '2025-10-20', 'N', 0);
UPDATE Dokr SET DokrZbId = (SELECT z.DokrID FROM Dokr z WHERE z.Sifra_oe = 301 AND z.Sifra_dok = 2 AND z.Broj_dok = 980)
WHERE Sifra_oe = 301 AND Sifra_dok = 88 AND Broj_dok IN (980, 981);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, 1, d.Datum_dok, '004001', d.Sifra_Kup, 'V',
    CASE d.Broj_dok WHEN 980 THEN CASE d.Sifra_dok WHEN 2 THEN 200 ELSE 120 END ELSE 80 END, 31, 31, 31, 31, 5, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 301 AND d.Broj_dok IN (980, 981);
