-- Stand-in for SQL Server: procedure SP_Daj_Diviz_Art @Sifra_Art, @Sifra_Div OUTPUT (UnvMater.DivizArt;
-- the orders' limit per division, the documents' split by division): the article's division
-- (KatArt.sifra_div), 0 when it has none.
SELECT COALESCE(CAST(NULLIF(sifra_div, '') AS INTEGER), 0) AS Sifra_Div FROM KatArt WHERE Sifra_Art = @Sifra_Art;
