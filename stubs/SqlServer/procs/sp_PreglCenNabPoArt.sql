-- Stand-in for SQL Server: procedure sp_PreglCenNabPoArt, the stored cost prices by article and
-- month with their total (a-pregl_nab_ceni, IzvMater.PreglCenNabPoArt), filtered by year, month,
-- group and subgroup.
SELECT c.Godina, c.Mesec, c.Sifra_Art, a.ImeArt, a.EdMera, c.Cena_Surovini, c.Cena_Energ, c.Cena_Amort, c.Cena_Plata, c.Cena_Dr,
       c.Cena_Surovini + c.Cena_Energ + c.Cena_Amort + c.Cena_Plata + c.Cena_Dr AS Vkupno
FROM CenNabPoArt c LEFT JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
WHERE (@Godina IS NULL OR c.Godina = @Godina) AND (@Mesec IS NULL OR c.Mesec = @Mesec)
  AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
ORDER BY c.Godina, c.Mesec, c.Sifra_Art;
