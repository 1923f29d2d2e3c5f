-- Stand-in for SQL Server: procedure SP_ArtKod @Nom (BarKod.NajdiSifraOdBar: a barcode typed as
-- "+code" or scanned after "#" into an article field, e.g. a-matdok's items): the articles whose own
-- barcode (KatArt.Nom), extra barcode (ABARKOD) or packing barcode (ABarPak) is @Nom, with their
-- names; more than one row lets the user choose.
SELECT DISTINCT k.Sifra_Art AS sifra_art, k.ImeArt AS imeart
FROM KatArt k
WHERE k.Nom = @Nom
   OR k.Sifra_Art IN (SELECT Sifra_Art FROM ABARKOD WHERE Nom = @Nom)
   OR k.Sifra_Art IN (SELECT Sifra_Art FROM ABarPak WHERE Nom = @Nom)
ORDER BY k.Sifra_Art;
