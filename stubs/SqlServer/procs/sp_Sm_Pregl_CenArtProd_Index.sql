-- Stand-in for SQL Server: procedure sp_Sm_Pregl_CenArtProd_Index @Sifra_Art (a-sm-cenartprod, print
-- the index of all articles' lists, IzvSMR.SMCenArtProdIndex): every sales price list (SmCenArtProd;
-- the one article's when @Sifra_Art is given) with its price, validity, kind, state and how many
-- groups of units have their own price in it (SmCenArtPr_Org).
SELECT p.Sifra_Art, a.ImeArt, p.SmCenArtProdID, p.SmCenArtProd_Ime, p.Vazi_Od, p.Vazi_Do, p.TipRedAkc,
    p.SmCenArtProdAktiven AS Aktiven, p.CenaProd,
    (SELECT COUNT(*) FROM SmCenArtPr_Org o WHERE o.SmCenArtProdID = p.SmCenArtProdID) AS BrGrOrg
FROM SmCenArtProd p LEFT JOIN KatArt a ON a.Sifra_Art = p.Sifra_Art
WHERE @Sifra_Art IS NULL OR p.Sifra_Art = @Sifra_Art
ORDER BY p.Sifra_Art, p.Vazi_Od, p.SmCenArtProdID;
