-- Stand-in for SQL Server: procedure SP_Daj_DepozAmb_Art @Sifra_Art, @Sif_Depoz_Amb OUTPUT
-- (UnvMater.DepozAmbArt; a-matdok's items and a-dgen, the deposit packaging that goes with an
-- article): the article's deposit packaging code, KatArt.Sif_Depoz_Amb.
SELECT (SELECT Sif_Depoz_Amb FROM KatArt WHERE Sifra_Art = @Sifra_Art) AS Sif_Depoz_Amb;
