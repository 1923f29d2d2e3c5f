-- Seed of issue 23's second part (h25): service work orders, vehicles and transport, loans and
-- cheques, code tables of divisions. Each table below belongs to the screens named beside it.

-- Kinds of transport (a-vidvozila: a-vnes_vidvozila MaskvidVozila / BazaVidVozila, read through
-- sp_PodigniMatic 'VidVozila') and the allowance per kind and distance (a-cen_vidvozila,
-- MaskCenVidVoz / BazaCenVidVoz). Codes are alphanumeric (Kluc keeps them as typed).
CREATE TABLE VidVozila (Sifra_Vid_Voz NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, Ime_Vid_Voz NVARCHAR(40));
CREATE TABLE CenVidVozila (Sifra_Vid_Voz NVARCHAR(20) COLLATE NOCASE, KM INT, Cena DECIMAL(18,4));
CREATE VIEW lkp_VidVozila AS SELECT Sifra_Vid_Voz AS Sifra, Ime_Vid_Voz AS Ime, '' AS Ime2 FROM VidVozila;
CREATE VIEW Matic_VidVozila AS SELECT *, Sifra_Vid_Voz AS Kluc FROM VidVozila;
CREATE TRIGGER Matic_VidVozila_Brisi INSTEAD OF DELETE ON Matic_VidVozila BEGIN DELETE FROM VidVozila WHERE Sifra_Vid_Voz = OLD.Kluc; END;
INSERT INTO VidVozila VALUES ('KAM', 'Kamion');
INSERT INTO CenVidVozila VALUES ('KAM', 100, 1500), ('KAM', 300, 4000);
