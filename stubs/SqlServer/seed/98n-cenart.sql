-- Seed of issue 23's article prices and calculation groups (h51).

-- A client's groups for calculation (a-presm_grupi, BazaPresmGrupi; printed by
-- a-pregl_presm_grupi): one row per client and group number.
CREATE TABLE PresmGrupa (
    Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Broj_PresmGrupa INT, Ime_PresmGrupa NVARCHAR(60),
    PRIMARY KEY (Sifra_Kup, Broj_PresmGrupa)
);

-- Client 000051 with group 1 already stored.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, KojaCena, TipKup) VALUES
    ('000051', 'Kupuvac 51', 'Ulica 51', 'Skopje', '', '4030000000051', 'D', '1', '');
INSERT INTO PresmGrupa (Sifra_Kup, Broj_PresmGrupa, Ime_PresmGrupa) VALUES ('000051', 1, 'Golemoprodazba');
