-- Stand-in for SQL Server: procedure sp_BrisiArtikalOdGrArt @Sif_GrArt, @Sifra_Art (IzvPreglMatic.VnesiGrArt,
-- F8 in the grid of a-katart's groups of articles): takes the article out of the group (SGrArt).
DELETE FROM SGrArt WHERE Sif_GrArt = rtrim(@Sif_GrArt) AND Sifra_Art = rtrim(@Sifra_Art);
