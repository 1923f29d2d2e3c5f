-- Seed of the service orders and price tables: the reviews of transport payments and
-- the service order reports and price tables of unit 48.

-- The allowance list per kind of transport (a-pregC_vidvozila, sp_Matic_Pregled 'CenVidVozila'):
-- each row of CenVidVozila as its kind's code and "name, km, price".
CREATE VIEW lkp_CenVidVozila AS SELECT c.Sifra_Vid_Voz AS Sifra,
    v.Ime_Vid_Voz || ' ' || c.KM || ' km ' || CAST(c.Cena AS REAL) AS Ime, '' AS Ime2
FROM CenVidVozila c LEFT JOIN VidVozila v ON v.Sifra_Vid_Voz = c.Sifra_Vid_Voz;

-- Unit 48, a service shop of its own: orders 48/1 (15.1.2027, client 000001, car 002001) and 48/2
-- (2.3.2027, under guarantee), each with its parts as a requisition (type 50) of unit 48 linked to
-- the order (DokRabNal): 1 and 2 pieces of sugar 001002 at 60 (a-servis_rn_kartica).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (48, 'Servis 48', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Zatv, Opis, Sifra_Kup, ImeKlient, Garancija, Sifra_Proiz, Pomosen)
VALUES (48, 1, '2027-01-15 00:00:00', NULL, 'Redoven servis', '000001', 'Petar', 'N', '002001', 'N'),
       (48, 2, '2027-03-02 00:00:00', NULL, 'Popravka', '000001', 'Petar', 'D', '002001', 'N');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_nal, Broj_nal, Sifra_Kup, Datum_dok, DanDokCena, Pec_Fisc)
VALUES (48, 50, 1, 'I', '1', 10, 0, '000001', '2027-01-15', 'N', 0), (48, 50, 2, 'I', '1', 10, 0, '000001', '2027-03-02', 'N', 0);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
SELECT d.DokrID, 48, 50, d.Broj_dok, 1, d.Datum_dok, '001002', '000001', 'I', d.Broj_dok, 60, 60, 50, 50, 0, '002', 0, 'N'
FROM Dokr d WHERE d.Sifra_oe = 48 AND d.Sifra_dok = 50;
INSERT INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav)
SELECT d.DokrID, r.RabNalID, 48, d.Datum_dok, 'T' FROM Dokr d JOIN RabNal r ON r.Sifra_oeRab = 48 AND r.Broj_RabN = d.Broj_dok
WHERE d.Sifra_oe = 48 AND d.Sifra_dok = 50;

-- Client 000048 of client type 71 (a-cen-izveden): its derived prices are the articles' wholesale
-- prices less its type's discount on their subgroup (CenPoPodgr, 92-uslovi.sql: 3 % on 000001).
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, TipKup) VALUES
    ('000048', 'Avtoservis kupuvac', 'Ulica 48', 'Skopje', '', '4030000000048', 'D', '1', '71');
-- Its own discount of 5 % on subgroup 000002 (a row of a-cenkompodgr, the client's code as TipKup),
-- which a-cen-komint-pregled combines with its type's.
INSERT INTO CenPoPodgr (Sifra_Podelba, TipKup, Tip_Podelba, Uces, Uces2) VALUES ('000002', '000048', 'B', 5, 0);

-- The discount columns a-cenkompodgr (MaskCenPodgrKat / BazaCenPodgrKat) also writes and reads
-- back; there the rows of one client (its code as TipKup) are kinds A (a category, Drugo7 by
-- default), B (a subgroup) and C (a group).
ALTER TABLE CenPoPodgr ADD COLUMN Uces3 DECIMAL DEFAULT 0;
ALTER TABLE CenPoPodgr ADD COLUMN ParamN1 DECIMAL DEFAULT 0;
ALTER TABLE CenPoPodgr ADD COLUMN ParamN2 DECIMAL DEFAULT 0;
ALTER TABLE CenPoPodgr ADD COLUMN ParamN3 DECIMAL DEFAULT 0;
