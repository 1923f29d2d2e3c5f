-- Stand-in for SQL Server: procedure sp_ZalIMinZal @Sif_GrOrg, @Sifra_Art, @Zaliha OUTPUT, @MinZal OUTPUT
-- (MaskDokrStavki.ProvPodMinZal, a-matdok with Konfig OpomPodMinZalGrOE naming a group of units: an
-- item of an invoice): the article's stock in the group's units (the stored items, ZalihaNivoa)
-- and the sum of their minimum stocks (OptZalPoOe).
SELECT IFNULL(SUM(z.Zaliha), 0) AS Zaliha, IFNULL(SUM(z.MinZal), 0) AS MinZal
FROM ZalihaNivoa z
WHERE z.Sifra_Art = @Sifra_Art AND z.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Sif_GrOrg);
