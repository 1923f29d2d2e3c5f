-- Stand-in for SQL Server: procedure sp_SM_PodigniProd_Filter, the articles of a group change of
-- sales prices (a-sm-cenartprod with Konfig SmProd_Grupna D, ObrSMCenArtProdGen.CistoPredloziX):
-- the article @SifArtTocen, the articles placed in a unit of layout @Sifra_LayOut (LayOutElem,
-- KatArt.Sifra_LayOutUnit), those of subgroup @Sifra_Podg (each filter left out is no filter);
-- with stock, purchase price, the regular sales price valid today (else the article's price) and
-- the tariff's rate.
SELECT k.Sifra_Art, k.ImeArt,
    COALESCE((SELECT SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art), 0) AS zaliha,
    COALESCE(k.Nabavna, 0) AS nabcena,
    COALESCE((SELECT p.CenaProd FROM SmCenArtProd p WHERE p.Sifra_Art = k.Sifra_Art AND p.TipRedAkc = 'R' AND p.SmCenArtProdAktiven = 'D'
              AND date(p.Vazi_Od) <= date('now') AND date(p.Vazi_Do) >= date('now') ORDER BY p.Vazi_Od DESC LIMIT 1), k.Cena, 0) AS prodcena,
    COALESCE(t.ProcOsn, 0) AS procosn
FROM KatArt k LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
WHERE (@SifArtTocen IS NULL OR k.Sifra_Art = @SifArtTocen)
  AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_LayOut IS NULL OR k.Sifra_LayOutUnit IN (SELECT e.Sifra_LayOutUnit FROM LayOutElem e WHERE e.Sifra_LayOut = @Sifra_LayOut))
ORDER BY k.Sifra_Art;
