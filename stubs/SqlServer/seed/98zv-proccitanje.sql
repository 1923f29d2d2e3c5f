-- Rows only the reading procedures' tests need (ProcCitanjeTests), unit 85.
-- a-virman, payment orders by documents (sp_DokZaNalozi): invoices 1 and 2 of unit 85 to client 008501,
-- whose giro account is on its card, and invoice 3 of a later month.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (85, 'Prodavnica 85', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Ziro, Banka, Aktiven, KojaCena) VALUES
    ('008501', 'Platec 85', 'Ulica 85', 'Skopje', '300000000008501', 'Banka 85', 'D', '1');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Rok, Identif_Br, Toc200) VALUES
    (85, 10, 1, 'I', '1', '008501', '2027-08-02', 15, 'F-851', 1180),
    (85, 10, 2, 'I', '1', '008501', '2027-08-05', 0, 'F-852', 590),
    (85, 10, 3, 'I', '1', '008501', '2027-09-01', 0, 'F-853', 100);
