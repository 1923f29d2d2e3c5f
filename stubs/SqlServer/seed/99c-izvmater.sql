-- Rows only the report screens' option tests need (IzvMaterOpcTests), unit 88.
-- Unit 88, client 008801, article 880001 (tariff 001, 18 %; purchase price 40, sales price 100).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (88, 'Magacin 88', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Aktiven) VALUES ('008801', 'Kupuvac 88', 'Ulica 88', 'Skopje', 'D');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Nabavna, Cena) VALUES
    ('880001', 'Artikl 88', 'kom', '001', '000001', 'M', 'D', 40, 100);
-- a-kartart: order 8801 (type 55) of client 008801 for 6 pieces of 880001 at 100, of which 4 were
-- invoiced (invoice 8802); a receipt of 10 at 40 before it; a retail price change (902) of 6
-- pieces from 100 to 110 on 2026-10-20 and a financial difference of 12 on entry on 2026-10-25.
INSERT INTO Naracki (NarID, Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar) VALUES (8801, 88, 55, 8801, '008801', '2026-11-01');
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, POsn) VALUES (8801, 1, '880001', 6, 100, 18);
INSERT INTO Stavr (Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, NabCena, NarID) VALUES
    (88, '20', 8801, '2026-10-10', '880001', NULL, 'V', 10, 40, 40, 40, NULL),
    (88, '10', 8802, '2026-11-05', '880001', '008801', 'I', 4, 100, 100, 40, '8801');
INSERT INTO RazlCeni (Sifra_OE, Sifra_Razl, Broj_Razl, Broj_TrgKniga, Datum_Razl, Sifra_Art, Kolic, PocetnaCena, KrajnaCena)
VALUES (88, '902', 8801, 1, '2026-10-20', '880001', 6, 100, 110);
INSERT INTO RazlFin (Sifra_oe, Broj_RazlFin, VlIzl, Iznos_Razl, Datum_Dok, Sifra_Art, PTar, POsn)
VALUES (88, 8801, 'V', 12, '2026-10-25', '880001', '001', 18);
