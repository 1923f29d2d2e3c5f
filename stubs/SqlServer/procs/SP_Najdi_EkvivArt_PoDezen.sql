-- Stand-in for SQL Server: procedure SP_Najdi_EkvivArt_PoDezen @Sifra_Art_Osn, @Dezen, OUTPUT @Sifra_Art_Map
-- (MaskZapPrerab.11.vb NajdiEkvivArt_PoDezen: a-zprerab's "po sostav" (F11 or its button) when a leading
-- material of the recipe, its last three characters replaced by the product's 3-digit pattern (lot),
-- names no article): the article that code maps to in that pattern, from EkvivDezen (NULL when none).
SELECT (SELECT e.Sifra_Art_Map FROM EkvivDezen e WHERE e.Sifra_Art_Osn = @Sifra_Art_Osn AND e.Dezen = @Dezen
    ORDER BY e.GrupaEkviv, e.Rbr LIMIT 1) AS Sifra_Art_Map;
