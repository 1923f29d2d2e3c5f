-- Stand-in for SQL Server: procedure sp_BrisiCenNabPoArt, the cost prices of a month (of one
-- subgroup's articles when given) before a change writes them again; @Greska 0 is done.
DELETE FROM CenNabPoArt WHERE Godina = @Godina AND Mesec = @Mesec
  AND (@Sifra_Podg IS NULL OR Sifra_Art IN (SELECT Sifra_Art FROM KatArt WHERE Sifra_Podg = @Sifra_Podg));
SELECT 0 AS Greska;
