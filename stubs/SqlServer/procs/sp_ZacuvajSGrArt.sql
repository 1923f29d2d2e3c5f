-- Stand-in for SQL Server: procedure sp_ZacuvajSGrArt @Sif_GrArt, @Sifra_Art (IzvPreglMatic.VnesiGrArt, F8
-- in the grid of a-katart's groups of articles): puts the article into the group (SGrArt), once.
INSERT INTO SGrArt (Sif_GrArt, Sifra_Art)
SELECT rtrim(@Sif_GrArt), rtrim(@Sifra_Art)
WHERE NOT EXISTS (SELECT 1 FROM SGrArt WHERE Sif_GrArt = rtrim(@Sif_GrArt) AND Sifra_Art = rtrim(@Sifra_Art));
