-- Stand-in seed: the report options that take effect: unit 39 'Parametri 39'
-- and its invoices of March 2029, which no other area's report sees. Buyers 003901 (division 1 34,
-- level 34, region R34) and 003902 (region R341), the lookups of seed/99zz-param17.sql; plastic
-- crate 039001 (0.5 kg a piece), 4 on invoice 39/10/1 to 003901 and 6 on 39/10/2 to 003902, at 10.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (39, 'Parametri 39', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Aktiven, KojaCena, Sifra_reg, Sifra_Nivo, Kdrugo1) VALUES
    ('003901', 'Kupuvac 3901', 'Ulica 39', 'Skopje', 'D', '1', 'R34', '34', 34),
    ('003902', 'Kupuvac 3902', 'Ulica 391', 'Skopje', 'D', '1', 'R341', NULL, NULL);
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, Nabavna, Cena) VALUES
    ('039001', 'Gajba 39', 'kom', '001', '000001', 'M', 'D', 10, 10);
INSERT INTO KatAmb (Sifra_Amb, ImeAmb, SodrziArt, VoGAmb, Povratna, DaliPlastika, Tezina_Amb) VALUES ('039001', 'Gajba 39', 0, 0, 'D', 'D', 0.5);
INSERT INTO Dokr (DokrID, Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok) VALUES
    (3901, 39, 10, 1, 'I', '1', '003901', '2029-03-10'),
    (3902, 39, 10, 2, 'I', '1', '003902', '2029-03-11');
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, NabCena, PTar, POsn) VALUES
    (3901, 39, '10', 1, 1, '2029-03-10', '039001', '003901', 'I', 4, 10, 10, 10, '001', 18),
    (3902, 39, '10', 2, 1, '2029-03-11', '039001', '003902', 'I', 6, 10, 10, 10, '001', 18);
