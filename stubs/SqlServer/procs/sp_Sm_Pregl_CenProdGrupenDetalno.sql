-- Stand-in for SQL Server: procedure sp_Sm_Pregl_CenProdGrupenDetalno @KoiAkcii, @SmCenArtProdGrupenID
-- (a-sm-cenartprod, the action price lists' tab, print; IzvSMR.SMCenProdGrupenDetalen): the articles
-- of the grouped sales price lists (SmCenArtProd sharing a SmCenArtProdGrupenID; only that group's
-- when @SmCenArtProdGrupenID is given and not 0) with their price, validity and state against the
-- article's regular price (KatArt.Cena); @KoiAkcii A the lists valid today, N those ended before
-- today, S all.
SELECT p.SmCenArtProdGrupenID, p.Sifra_Art, a.ImeArt, p.SmCenArtProdID, p.SmCenArtProd_Ime, p.Vazi_Od, p.Vazi_Do,
    p.TipRedAkc, p.SmCenArtProdAktiven AS Aktiven, a.Cena AS RedovnaCena, p.CenaProd
FROM SmCenArtProd p LEFT JOIN KatArt a ON a.Sifra_Art = p.Sifra_Art
WHERE p.SmCenArtProdGrupenID IS NOT NULL
  AND (COALESCE(@SmCenArtProdGrupenID, 0) = 0 OR p.SmCenArtProdGrupenID = @SmCenArtProdGrupenID)
  AND (@KoiAkcii = 'S' OR @KoiAkcii IS NULL
       OR (@KoiAkcii = 'A' AND date(p.Vazi_Od) <= date('now') AND (p.Vazi_Do IS NULL OR date(p.Vazi_Do) >= date('now')))
       OR (@KoiAkcii = 'N' AND date(p.Vazi_Do) < date('now')))
ORDER BY p.SmCenArtProdGrupenID, p.Sifra_Art, p.Vazi_Od;
