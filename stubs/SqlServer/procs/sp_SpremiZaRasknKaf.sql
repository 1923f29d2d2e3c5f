-- Stand-in for SQL Server: procedure sp_SpremiZaRasknKaf (a-raskn-norm, obrRasknNorm.Raskn_1_Dok):
-- the materials a sold document @DokrID used by the norms (GSostav) of its unit's group that sells
-- by norms (GotovPro 'D'): per item and material, the item's quantity times the material's quantity
-- for Za_Kolku, issued from the unit's first unit of materials (GotovSurovOrg, else the unit
-- itself) at the material's purchase price; @Sifra_ArtNemaRaskn returns an article of the document
-- that has no norm there (empty when all have one). @Sifra_OEPr, @Datum, @BrVrtenja, @KoiNacPlak,
-- @SamoOdGSostav and @RasknNorPoNNab are named only: ObrRaskNormOdPromet sends them here in its
-- mode K, which no menu code opens (a-raskn-norm-prom's mode P runs sp_SpremiZaRasknKafPromet).
SELECT COALESCE((SELECT g.Sifra_OE_Sur FROM GotovSurovOrg g WHERE g.Sifra_OE_Got = d.Sifra_oe ORDER BY g.Reden LIMIT 1), d.Sifra_oe) AS Sifra_OE,
    n.Sifra_Sur AS Sifra_art, ROUND(s.Kolic * n.Kolicina / COALESCE(NULLIF(n.Za_Kolku, 0), 1), 4) AS Kolic,
    'N' AS DanDokCena, k.Nabavna AS DokCena, COALESCE(t.ProcOsn, 0) AS POsn, k.Sifra_Tar AS Sifra_tar
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID
    JOIN GSostav n ON n.Sifra_Art = s.Sifra_Art
        AND n.Sif_GrOrg IN (SELECT x.Sif_GrOrg FROM SGrOrg x JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = d.Sifra_oe AND o.GotovPro = 'D')
    LEFT JOIN KatArt k ON k.Sifra_Art = n.Sifra_Sur LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
WHERE d.DokrID = @DokrID ORDER BY s.RBr, n.Reden;
SELECT COALESCE((SELECT s.Sifra_Art FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID
    WHERE d.DokrID = @DokrID AND NOT EXISTS (SELECT 1 FROM GSostav n JOIN SGrOrg x ON x.Sif_GrOrg = n.Sif_GrOrg
        JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = d.Sifra_oe AND o.GotovPro = 'D' AND n.Sifra_Art = s.Sifra_Art)
    ORDER BY s.RBr LIMIT 1), '') AS Sifra_ArtNemaRaskn;
