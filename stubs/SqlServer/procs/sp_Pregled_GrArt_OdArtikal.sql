-- Stand-in for SQL Server: procedure sp_Pregled_GrArt_OdArtikal (a-katart, MaskArt's button of the groups
-- of articles, IzvMatic.PregGrArtOdArt, in the grid): every group of articles (GrArt) with the article
-- @Sifra_Art, whether the article is in it (Clen D/N, from SGrArt) and VnesiClen, the same at first,
-- which the user types D or N into; F8 in the grid stores the changes (IzvPreglMatic.VnesiGrArt:
-- sp_ZacuvajSGrArt, sp_BrisiArtikalOdGrArt).
SELECT g.Sif_GrArt, g.ImeGrArt AS Ime_GrArt, rtrim(@Sifra_Art) AS Sifra_Art, IFNULL(a.ImeArt, '') AS ImeArt,
       CASE WHEN EXISTS (SELECT 1 FROM SGrArt s WHERE s.Sif_GrArt = g.Sif_GrArt AND s.Sifra_Art = rtrim(@Sifra_Art)) THEN 'D' ELSE 'N' END AS Clen,
       CASE WHEN EXISTS (SELECT 1 FROM SGrArt s WHERE s.Sif_GrArt = g.Sif_GrArt AND s.Sifra_Art = rtrim(@Sifra_Art)) THEN 'D' ELSE 'N' END AS VnesiClen
FROM GrArt g
LEFT JOIN KatArt a ON a.Sifra_Art = rtrim(@Sifra_Art)
ORDER BY g.Sif_GrArt;
