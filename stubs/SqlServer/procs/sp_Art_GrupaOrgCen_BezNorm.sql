-- Stand-in for SQL Server: procedure sp_Art_GrupaOrgCen_BezNorm (a-art_beznorm): the articles with
-- a price in the group of units @Gr_Org (CenGrOrg) that have no norm there (GSostav).
SELECT c.Sifra_Art, a.ImeArt, a.EdMera, c.Cena FROM CenGrOrg c LEFT JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art
WHERE c.Sif_GrOrg = @Gr_Org AND NOT EXISTS (SELECT 1 FROM GSostav g WHERE g.Sif_GrOrg = c.Sif_GrOrg AND g.Sifra_Art = c.Sifra_Art)
ORDER BY c.Sifra_Art;
