-- Seed of the production area (issue 22, production): bills of material (a-sostav, MaskSostav /
-- BazaSostav: the raw materials of a finished article), a finished article made of the core
-- articles of 10-osnovni.sql and its recipe.
CREATE TABLE Sostav (
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, Sifra_Sur NVARCHAR(20) COLLATE NOCASE, Ima_Kolic DECIMAL,
    Cena DECIMAL, VkCena DECIMAL, VodeckiArtikal NCHAR(1), KolicZbir NCHAR(1), FiraProc DECIMAL,
    Za_Kolku DECIMAL, Sifra_Formula NVARCHAR(20)
);
-- A finished product (MKProiz 'G'): white bread, made of flour and sugar.
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, MKProiz, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Nom) VALUES
    ('003001', 'Leb bel 0.5kg', 'kom', '002', '000001', 'M', 'G', 'D', 'D', 1, 20, 20, 30, 35, 35, 30, '5310000000043');
INSERT INTO Sostav (Sifra_Art, Sifra_Sur, Ima_Kolic, Cena, VkCena, VodeckiArtikal, KolicZbir, FiraProc, Za_Kolku, Sifra_Formula) VALUES
    ('003001', '001001', 0.4, 38.5, 16.3, 'N', 'N', 0, 1, NULL),
    ('003001', '001002', 0.02, 45, 16.3, 'N', 'N', 0, 1, NULL);
