-- Leftovers (OstanatoTests): an order from sales and stock (a-podg_narac_prodzal, PodgEvidF "NAR",
-- sp_Prodazba_Zaliha_ZaNaracka). The shop 64 took in T-shirts 640001 on receipt 64/20/1 of 1.3.2024
-- (5 red M, 4 red L) and sold them on invoice 64/10/1 of 10.3.2024 (3 red M, 4 red L); an item's
-- colour and size are in its lot ("article colour:size"), so 2 red M are left in stock.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (64, 'Prodavnica 64', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena) VALUES
    ('640001', 'Maica 64', 'kom', '002', '000001', 'M', 'D', 'D', 1, 200, 300, 300, 350, 350, 300);
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc) VALUES
    (64, 20, 1, 'V', '2', 10, 0, NULL, '2024-03-01', 'N', 0),
    (64, 10, 1, 'I', '1', 10, 0, '000001', '2024-03-10', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena, LotBr)
SELECT d.DokrID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, v.RBr, d.Datum_dok, '640001', d.Sifra_Kup, d.VlIzl, v.Kolic, 300, 300, 200, 200, 18, '002', 0, 'N', v.Lot
FROM Dokr d JOIN (SELECT 20 AS Dok, 1 AS RBr, 5 AS Kolic, '640001 CRVENA:M' AS Lot UNION ALL SELECT 20, 2, 4, '640001 CRVENA:L'
    UNION ALL SELECT 10, 1, 3, '640001 CRVENA:M' UNION ALL SELECT 10, 2, 4, '640001 CRVENA:L') v ON v.Dok = d.Sifra_dok
WHERE d.Sifra_oe = 64 AND d.Broj_dok = 1;
