-- Stand-in for SQL Server: procedure sp_Izv_Art_Anomalii (a-kontr_art_kaf): what is amiss with the
-- articles of unit @Sifra_Oe's groups that sell by norms (GotovPro 'D'), by the codes checked in
-- @KoiAnom (all when NULL): 1 a priced article (CenGrOrg) without a norm (GSostav), 2 an article
-- with a norm but no price, 3 an article with a norm that is no finished product (MKProiz 'G'),
-- 4 a material of a norm that is itself a finished product.
SELECT '1' AS KojaAnom, c.Sif_GrOrg, c.Sifra_Art, a.ImeArt, NULL AS Sifra_Sur, NULL AS ImeSur FROM CenGrOrg c LEFT JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art
WHERE c.Sif_GrOrg IN (SELECT x.Sif_GrOrg FROM SGrOrg x JOIN GrOrg g ON g.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = @Sifra_Oe AND g.GotovPro = 'D')
  AND (@KoiAnom IS NULL OR instr(@KoiAnom, '1') > 0)
  AND NOT EXISTS (SELECT 1 FROM GSostav n WHERE n.Sif_GrOrg = c.Sif_GrOrg AND n.Sifra_Art = c.Sifra_Art)
UNION ALL
SELECT DISTINCT '2', n.Sif_GrOrg, n.Sifra_Art, a.ImeArt, NULL, NULL FROM GSostav n LEFT JOIN KatArt a ON a.Sifra_Art = n.Sifra_Art
WHERE n.Sif_GrOrg IN (SELECT x.Sif_GrOrg FROM SGrOrg x JOIN GrOrg g ON g.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = @Sifra_Oe AND g.GotovPro = 'D')
  AND (@KoiAnom IS NULL OR instr(@KoiAnom, '2') > 0)
  AND NOT EXISTS (SELECT 1 FROM CenGrOrg c WHERE c.Sif_GrOrg = n.Sif_GrOrg AND c.Sifra_Art = n.Sifra_Art)
UNION ALL
SELECT DISTINCT '3', n.Sif_GrOrg, n.Sifra_Art, a.ImeArt, NULL, NULL FROM GSostav n LEFT JOIN KatArt a ON a.Sifra_Art = n.Sifra_Art
WHERE n.Sif_GrOrg IN (SELECT x.Sif_GrOrg FROM SGrOrg x JOIN GrOrg g ON g.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = @Sifra_Oe AND g.GotovPro = 'D')
  AND (@KoiAnom IS NULL OR instr(@KoiAnom, '3') > 0) AND COALESCE(a.MKProiz, '') <> 'G'
UNION ALL
SELECT '4', n.Sif_GrOrg, n.Sifra_Art, a.ImeArt, n.Sifra_Sur, k.ImeArt FROM GSostav n LEFT JOIN KatArt a ON a.Sifra_Art = n.Sifra_Art
    LEFT JOIN KatArt k ON k.Sifra_Art = n.Sifra_Sur
WHERE n.Sif_GrOrg IN (SELECT x.Sif_GrOrg FROM SGrOrg x JOIN GrOrg g ON g.Sif_GrOrg = x.Sif_GrOrg WHERE x.Sifra_OE = @Sifra_Oe AND g.GotovPro = 'D')
  AND (@KoiAnom IS NULL OR instr(@KoiAnom, '4') > 0) AND k.MKProiz = 'G'
ORDER BY 1, 3, 5;
