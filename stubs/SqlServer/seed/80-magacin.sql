-- Seed of the warehouse area (issue 22, WHM): the sections (Solsalix) and the storage locations of
-- a warehouse unit, kept on a-sekkonf / a-lokkonf (MaskWhmSekcii, MaskWhmLokacii and their detail
-- editors MaskWhmSekcija, MaskWhmLokacija) and listed by a-prsekmag / a-prlokacmag. IDs compare
-- without case, as on the server's collation.
CREATE TABLE WhmSekcija (
    Sifra_Oe INT, Solsalix_ID NVARCHAR(15) COLLATE NOCASE, Solsalix_Ime NVARCHAR(40),
    Solsalix_BarKod NVARCHAR(30), Solsalix_Opis NVARCHAR(100), Solsalix_Aktiven NCHAR(1),
    Sect_X_Max, Sect_X_Min, Sect_Y_Max, Sect_Y_Min, Sect_Z_Max, Sect_Z_Min, Sect_W_Max, Sect_W_Min,
    PRIMARY KEY (Sifra_Oe, Solsalix_ID)
);
CREATE TABLE WhmLokacija (
    Sifra_Oe INT, Lokac_ID NVARCHAR(30) COLLATE NOCASE, Solsalix_ID NVARCHAR(15) COLLATE NOCASE,
    Lokac_Ime NVARCHAR(40), Lokac_BarKod NVARCHAR(30), Lokac_Opis NVARCHAR(100), Lokac_Aktiven NCHAR(1),
    Lokac_X, Lokac_Y, Lokac_Z, Lokac_W, Lokac_DaliPovekeArt NCHAR(1), Lokac_DaliPovekeLot NCHAR(1),
    Lokac_Pick NCHAR(1),
    PRIMARY KEY (Sifra_Oe, Lokac_ID)
);
-- The Centrala's shelves A (with its first location) and B.
INSERT INTO WhmSekcija (Sifra_Oe, Solsalix_ID, Solsalix_Ime, Solsalix_BarKod, Solsalix_Aktiven) VALUES
    (1, 'A', 'Regal A', '2000000000011', 'D'),
    (1, 'B', 'Regal B', '2000000000028', 'D');
INSERT INTO WhmLokacija (Sifra_Oe, Lokac_ID, Solsalix_ID, Lokac_Ime, Lokac_BarKod, Lokac_Aktiven)
VALUES (1, 'A-01', 'A', 'Regal A polica 1', '2100000000019', 'D');
