-- Stand-in for SQL Server: procedure sp_DajArtOdProizv, the articles a production plant makes
-- (PodgRandGR's article list): the finished articles with a stored recipe (SostavKontr), code and name,
-- that plant @Sif_GrOrg's units (SGrOrg) took in as made, as the yield report counts them.
SELECT DISTINCT k.Sifra_Art, k.ImeArt FROM SostavKontr s JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE @Sif_GrOrg IS NULL OR EXISTS (SELECT 1 FROM Stavr st JOIN Dokr d ON d.DokrID = st.DokrID
    WHERE st.Sifra_Art = s.Sifra_Art AND st.VlIzl = 'V' AND d.Sifra_oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Sif_GrOrg))
ORDER BY k.Sifra_Art;
