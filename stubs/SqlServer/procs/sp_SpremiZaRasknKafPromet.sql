-- Stand-in for SQL Server: procedure sp_SpremiZaRasknKafPromet (a-raskn-norm-prom,
-- ObrRaskNormOdPromet "P"): the materials the day's turnover of unit @Sifra_OEPr used by norms: its
-- bills of @Datum not yet blocked whose type may be broken down (TipDok MozeRasknKaf 'D'), each
-- item times the norms (GSostav) of the unit's group that sells by norms, summed per material and
-- issued ('I') from the unit's first unit of materials (GotovSurovOrg, else the unit itself) at the
-- purchase price; @Sifra_ArtNemaRaskn returns the sold articles without a norm there, by commas.
SELECT 'I' AS Sto, COALESCE((SELECT g.Sifra_OE_Sur FROM GotovSurovOrg g WHERE g.Sifra_OE_Got = d.Sifra_oe ORDER BY g.Reden LIMIT 1), d.Sifra_oe) AS Sifra_OE,
    n.Sifra_Sur AS Sifra_art, ROUND(SUM(s.Kolic * n.Kolicina / COALESCE(NULLIF(n.Za_Kolku, 0), 1)), 4) AS Kolic,
    'N' AS DanDokCena, k.Nabavna AS DokCena, COALESCE(t.ProcOsn, 0) AS POsn, k.Sifra_Tar AS Sifra_tar
FROM Dokr d JOIN TipDok td ON td.Sifra_dok = d.Sifra_dok JOIN Stavr s ON s.DokrID = d.DokrID
    JOIN GSostav n ON n.Sifra_Art = s.Sifra_Art
        AND n.Sif_GrOrg IN (SELECT x.Sif_GrOrg FROM SGrOrg x JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = d.Sifra_oe AND o.GotovPro = 'D')
    LEFT JOIN KatArt k ON k.Sifra_Art = n.Sifra_Sur LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
WHERE d.Sifra_oe = @Sifra_OEPr AND date(d.Datum_dok) = date(@Datum) AND td.MozeRasknKaf = 'D' AND COALESCE(d.Blokiran, '') <> 'D'
GROUP BY n.Sifra_Sur ORDER BY n.Sifra_Sur;
SELECT COALESCE((SELECT group_concat(Sifra_Art, ',') FROM (SELECT DISTINCT s.Sifra_Art FROM Dokr d JOIN TipDok td ON td.Sifra_dok = d.Sifra_dok
    JOIN Stavr s ON s.DokrID = d.DokrID
    WHERE d.Sifra_oe = @Sifra_OEPr AND date(d.Datum_dok) = date(@Datum) AND td.MozeRasknKaf = 'D' AND COALESCE(d.Blokiran, '') <> 'D'
      AND NOT EXISTS (SELECT 1 FROM GSostav n JOIN SGrOrg x ON x.Sif_GrOrg = n.Sif_GrOrg JOIN GrOrg o ON o.Sif_GrOrg = x.Sif_GrOrg
          WHERE x.Sifra_OE = d.Sifra_oe AND o.GotovPro = 'D' AND n.Sifra_Art = s.Sifra_Art))), '') AS Sifra_ArtNemaRaskn;
