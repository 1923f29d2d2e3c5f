-- Stand-in for SQL Server: procedure sp_PregledGSostav (a-pregl_norm_gorged): the norms of the
-- groups of units (GSostav), of one group or all, in the article and material ranges (a NULL bound
-- is open); each material with its quantity for Za_Kolku and, with @Sifra_OE_Ceni, the article's
-- purchase price and the material's value.
SELECT g.Sif_GrOrg, o.Ime_GrOrg, g.Sifra_Art, a.ImeArt, a.EdMera, g.Za_Kolku, g.Reden, g.Sifra_Sur, k.ImeArt AS ImeSur,
    k.EdMera AS EdMeraSur, g.Kolicina,
    CASE WHEN @Sifra_OE_Ceni IS NULL THEN NULL ELSE k.Nabavna END AS Cena,
    CASE WHEN @Sifra_OE_Ceni IS NULL THEN NULL ELSE ROUND(g.Kolicina * k.Nabavna, 4) END AS Vrednost
FROM GSostav g LEFT JOIN GrOrg o ON o.Sif_GrOrg = g.Sif_GrOrg LEFT JOIN KatArt a ON a.Sifra_Art = g.Sifra_Art
    LEFT JOIN KatArt k ON k.Sifra_Art = g.Sifra_Sur
WHERE (@Sif_GrOrg IS NULL OR g.Sif_GrOrg = @Sif_GrOrg)
  AND (@Sifra_Art_Od IS NULL OR g.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR g.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Sur_Od IS NULL OR g.Sifra_Sur >= @Sifra_Sur_Od) AND (@Sifra_Sur_Do IS NULL OR g.Sifra_Sur <= @Sifra_Sur_Do)
ORDER BY g.Sif_GrOrg, g.Sifra_Art, g.Reden;
