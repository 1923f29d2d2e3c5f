-- Stand-in for SQL Server: procedure sp_NajdiArtOdPodg @Sifra_Podg (MaskCenNabPoArt, a new price
-- list of a-nabcena_gotproiz lists the subgroup's articles to be priced): the articles of the
-- subgroup, by code.
SELECT Sifra_Art, ImeArt FROM KatArt WHERE Sifra_Podg = @Sifra_Podg ORDER BY Sifra_Art;
