-- Stand-in for SQL Server: procedure sp_Sm_Pregl_CenArtProd @Sifra_Art, @SmCenArtProdID (a-sm-cenartprod,
-- print the article's lists or the chosen one, IzvSMR.SMCenArtProd): the sales price lists of the
-- article (SmCenArtProd; all of them when @SmCenArtProdID is 0) with the list's price, validity,
-- kind and state, and each group of units' own price in it (SmCenArtPr_Org, one row a group).
SELECT p.Sifra_Art, a.ImeArt, p.SmCenArtProdID, p.SmCenArtProd_Ime, p.Vazi_Od, p.Vazi_Do, p.TipRedAkc,
    p.SmCenArtProdAktiven AS Aktiven, p.CenaProd, o.Sif_GrOrg, g.Ime_GrOrg, o.CenaProdOrg, o.AktivenOrg
FROM SmCenArtProd p LEFT JOIN KatArt a ON a.Sifra_Art = p.Sifra_Art
LEFT JOIN SmCenArtPr_Org o ON o.SmCenArtProdID = p.SmCenArtProdID LEFT JOIN GrOrg g ON g.Sif_GrOrg = o.Sif_GrOrg
WHERE p.Sifra_Art = @Sifra_Art AND (COALESCE(@SmCenArtProdID, 0) = 0 OR p.SmCenArtProdID = @SmCenArtProdID)
ORDER BY p.Vazi_Od, p.SmCenArtProdID, o.Sif_GrOrg;
