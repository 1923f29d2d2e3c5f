-- Stand-in for SQL Server: procedure sp_SM_Podigni_SMCenArtPr_Org_1, a sales price list's prices
-- per unit group with the group's name (a-sm-cenartprod, BazaTenokSMCenArtProd.PodigniSMCenArtPr_Org).
SELECT o.Sif_GrOrg, o.CenaProdOrg, o.AktivenOrg, o.OpisCenArtProdOrg, COALESCE(g.Ime_GrOrg, '') AS Ime_GrOrg
FROM SmCenArtPr_Org o LEFT JOIN GrOrg g ON g.Sif_GrOrg = o.Sif_GrOrg
WHERE o.Sifra_Art = @Sifra_Art AND o.SmCenArtProdID = @SmCenArtProdId ORDER BY o.Sif_GrOrg;
