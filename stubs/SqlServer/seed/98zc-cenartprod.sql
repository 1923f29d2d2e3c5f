-- Seed of a-sm-cenartprod, an article's sales price lists.

-- An article's sales price lists (BazaTenokSMCenArtProd): price and validity, regular (R) or
-- promotional (A, of a group list SmCenArtProdGrupenID); and each list's prices per unit group.
CREATE TABLE SmCenArtProd (
    SmCenArtProdID INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    SmCenArtProd_Ime NVARCHAR(60), CenaProd DECIMAL, Vazi_Od DATETIME, Vazi_Do DATETIME, TipRedAkc NCHAR(1),
    SmCenArtProdAktiven NCHAR(1), SmCenArtProdGrupenID INT, OpisCenArtProd NVARCHAR(60), DatumNabC DATETIME
);
CREATE TABLE SmCenArtPr_Org (
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, SmCenArtProdID INT, Sif_GrOrg NVARCHAR(6) COLLATE NOCASE,
    CenaProdOrg DECIMAL, AktivenOrg NCHAR(1), OpisCenArtProdOrg NVARCHAR(60)
);

-- Unit 67 and its article 670001 (bought at 80, sold at 100).
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (67, 'Magacin 67', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, broj_presmgrupa) VALUES
    ('670001', 'Caj 67 100g', 'kom', '002', '000001', 'M', 'D', 'D', 1, 80, 80, 100, 100, 100, 100, 1);
