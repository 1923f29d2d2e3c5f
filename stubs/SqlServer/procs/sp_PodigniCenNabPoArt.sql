-- Stand-in for SQL Server: procedure sp_PodigniCenNabPoArt, the cost prices of a year and month
-- (of one subgroup's articles when @Sifra_Podg is given) with the article's name (a-nabcena_gotproiz,
-- BazaCenNabPoArt); no row is no price list for the month.
SELECT c.Sifra_Art, a.ImeArt, c.Godina, c.Mesec, c.Cena_Surovini, c.Cena_Energ, c.Cena_Amort, c.Cena_Plata, c.Cena_Dr
FROM CenNabPoArt c LEFT JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art
WHERE c.Godina = @Godina AND c.Mesec = @Mesec AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
ORDER BY c.rowid;
