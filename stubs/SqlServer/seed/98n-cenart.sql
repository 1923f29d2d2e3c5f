-- Seed of the article prices and calculation groups.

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

-- A supplier's price lists (a-sm-cendob, BazaTenokSMCenDob): the header with its validity, and a
-- row per group for calculation (0 the supplier's own level) with five levels of discount.
CREATE TABLE SMCenDob (
    SMCenDobID INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_Kup NVARCHAR(10) COLLATE NOCASE,
    SMCenDob_Ime NVARCHAR(60), Vazi_Od DATETIME, Vazi_Do DATETIME, Rok_Plak INT, TipRedAkc NCHAR(1), Aktiven NCHAR(1)
);
CREATE TABLE SMCenDob_Sta (
    SMCenDobID INT, Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Broj_PresmGrupa INT, Sifra_Plak INT,
    RabatProc1 DECIMAL, Dod_HierRab1, Dod_HierDob1, Iskaz_Fra1, SmCenDobStaAktiven1,
    RabatProc2 DECIMAL, Dod_HierRab2, Dod_HierDob2, Iskaz_Fra2, SmCenDobStaAktiven2,
    RabatProc3 DECIMAL, Dod_HierRab3, Dod_HierDob3, Iskaz_Fra3, SmCenDobStaAktiven3,
    RabatProc4 DECIMAL, Dod_HierRab4, Dod_HierDob4, Iskaz_Fra4, SmCenDobStaAktiven4,
    RabatProc5 DECIMAL, Dod_HierRab5, Dod_HierDob5, Iskaz_Fra5, SmCenDobStaAktiven5
);

-- An article's purchase price lists (a-sm-cenartnab, BazaTenokSMCenArtNab): price, validity and
-- five levels of discount, each list one row.
CREATE TABLE SMCenArtNab (
    SMCenArtNabID INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    SMCenArtNab_Ime NVARCHAR(60), CenaNab DECIMAL, Vazi_Od DATETIME, Vazi_Do DATETIME, TipRedAkc NCHAR(1), Aktiven NCHAR(1),
    SMCenArtNabGrupenID INT, Sifra_Kup NVARCHAR(10),
    RabatProc1 DECIMAL, Dod_HierRab1, Dod_HierDob1, Iskaz_Fra1, SmCenArtNabStaAktiven1,
    RabatProc2 DECIMAL, Dod_HierRab2, Dod_HierDob2, Iskaz_Fra2, SmCenArtNabStaAktiven2,
    RabatProc3 DECIMAL, Dod_HierRab3, Dod_HierDob3, Iskaz_Fra3, SmCenArtNabStaAktiven3,
    RabatProc4 DECIMAL, Dod_HierRab4, Dod_HierDob4, Iskaz_Fra4, SmCenArtNabStaAktiven4,
    RabatProc5 DECIMAL, Dod_HierRab5, Dod_HierDob5, Iskaz_Fra5, SmCenArtNabStaAktiven5,
    KolicDog4 DECIMAL, KolicDog5 DECIMAL, IznosDog4 DECIMAL, IznosDog5 DECIMAL
);

-- Article 051001 of calculation group 1, bought from supplier 000051 (a receipt of unit 54 on
-- 10.3.2023): a-sm-cenartnab shows that supplier and group.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, broj_presmgrupa) VALUES
    ('051001', 'Kafe 51 500g', 'kom', '002', '000001', 'M', 'D', 'D', 1, 0, 0, 150, 180, 180, 150, 1);
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (54, 'Magacin 54', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Stavr (Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, PTar, Uces, DanDokCena)
VALUES (54, 1, 1, 1, '2023-03-10', '051001', '000051', 'V', 10, 100, 100, 100, 100, 0, '002', 0, 'N');
