-- The item card at sales prices (ProcKartTests), unit 84: article 840001 (VAT
-- 18 %, bought at 40, sold at 100) received twice, 10 pieces on 5.10.2026 and 5 on 10.11.2026.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (84, 'Proc 84', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Nabavna, Cena) VALUES
    ('840001', 'Artikl 84', 'kom', '001', '000001', 'M', 'D', 40, 100);
INSERT INTO Stavr (Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena) VALUES
    (84, '20', 1, '2026-10-05', '840001', 'V', 10, 40, 40),
    (84, '20', 2, '2026-11-10', '840001', 'V', 5, 40, 40);
