-- Stand-in for SQL Server: procedure sp_cen_kom_izveden @Sifra_Kup, @Osn_Cen_Kom and the optional
-- filters @Kto (supplier), @Sifra_Art_Od/_Do, @Sifra_Gr, @Sifra_Podg, @Lokacija, @Sifra_Tar,
-- @Sifra_Brand, @Sifra_ZBrand (the brands of that group, DrgPodel.Sifra_drg1)
-- (IzvEdnost.CenKomintIzveden, a-cen-izveden): the client's derived prices, each
-- article's base price (Konfig osn_cen_kom: M retail, G the ready price, otherwise wholesale)
-- less the discounts its client type (Komint.TipKup) has on the article's subgroup (CenPoPodgr P)
-- or brand (B).
SELECT a.Sifra_Art, a.ImeArt, a.EdMera, a.Sifra_Podg, c.Sifra_Kup, c.ImeKup, c.TipKup,
       CASE rtrim(IFNULL(@Osn_Cen_Kom, '')) WHEN 'M' THEN a.malcena WHEN 'G' THEN a.gotcena ELSE a.dogcena END AS Osn_Cena,
       IFNULL(u.Uces, 0) AS Uces, IFNULL(u.Uces2, 0) AS Uces2,
       ROUND(CASE rtrim(IFNULL(@Osn_Cen_Kom, '')) WHEN 'M' THEN a.malcena WHEN 'G' THEN a.gotcena ELSE a.dogcena END
             * (1 - IFNULL(u.Uces, 0) / 100.0) * (1 - IFNULL(u.Uces2, 0) / 100.0), 4) AS Cena
FROM Komint c JOIN KatArt a LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
LEFT JOIN CenPoPodgr u ON u.TipKup = c.TipKup AND ((u.Tip_Podelba = 'P' AND u.Sifra_Podelba = a.Sifra_Podg)
    OR (u.Tip_Podelba = 'B' AND u.Sifra_Podelba = CAST(a.sifra_drg AS TEXT)))
WHERE c.Sifra_Kup = @Sifra_Kup
  AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Lokacija IS NULL OR a.lokacija = @Lokacija) AND (@Sifra_Tar IS NULL OR a.sifra_tar = @Sifra_Tar)
  AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
  AND (@Sifra_ZBrand IS NULL OR a.sifra_drg IN (SELECT Sifra_Drg FROM DrgPodel WHERE CAST(Sifra_drg1 AS INTEGER) = CAST(@Sifra_ZBrand AS INTEGER)))
  AND (@Kto IS NULL OR a.kto = @Kto)
ORDER BY a.Sifra_Art;
