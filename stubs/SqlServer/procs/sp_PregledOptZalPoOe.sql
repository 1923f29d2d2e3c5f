-- Stand-in for SQL Server: procedure sp_PregledOptZalPoOe, the stock levels by unit
-- (a-pregoptzal_oe, PodgPrSostav "Z"): the levels stored for unit @Sifra_Oe or for the member units
-- of the group of units @Sif_GrOrg (SGrOrg), the article range and supplier
-- (@Kto); @SamoDozv / @SamoNeDozv 'D' keep only the allowed / not allowed ones, @VkluciArtZal 'D'
-- adds the articles in stock without levels; with their stock (view ZalihaNivoa). @Podred 'A'
-- orders by name, otherwise by code.
SELECT z.Sifra_OE, z.ImeOrg, z.Sifra_Art, z.ImeArt, z.EdMera, z.Dozvoleno, z.MinZal, z.MaxZal, z.OptZal, z.MustStock, z.Zaliha
FROM ZalihaNivoa z
WHERE (z.ImaNivoa OR (@VkluciArtZal = 'D' AND z.Zaliha <> 0))
  AND (@Sifra_Oe IS NULL OR z.Sifra_OE = @Sifra_Oe)
  AND (@Sif_GrOrg IS NULL OR z.Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Sif_GrOrg))
  AND (@Sifra_Art_Od IS NULL OR z.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR z.Sifra_Art <= @Sifra_Art_Do)
  AND (@Kto IS NULL OR z.Kto = @Kto)
  AND (@SamoDozv <> 'D' OR z.Dozvoleno = 'D') AND (@SamoNeDozv <> 'D' OR IFNULL(z.Dozvoleno, '') <> 'D')
ORDER BY z.Sifra_OE, CASE WHEN @Podred = 'A' THEN z.ImeArt ELSE z.Sifra_Art END;
