-- Stand-in for SQL Server: procedure sp_SM_Daj_NabCDat, an article's purchase price on @ZaDatum
-- (BazaTenokSMCenArtNab.DajNabCenaDat, used by a-sm-cenartprod): the active regular purchase
-- price list valid that day, its first three discounts and the net price after them ('D' in
-- @ImaCena); without one, the article's purchase price and 'N'.
SELECT COALESCE(n.CenaNab, k.Nabavna, 0) AS faktcena, COALESCE(n.RabatProc1, 0) AS Rabat1, COALESCE(n.RabatProc2, 0) AS Rabat2,
    COALESCE(n.RabatProc3, 0) AS Rabat3,
    CASE WHEN n.CenaNab IS NULL THEN 0 ELSE 100 - 100 * (1 - COALESCE(n.RabatProc1, 0) / 100.0) * (1 - COALESCE(n.RabatProc2, 0) / 100.0) * (1 - COALESCE(n.RabatProc3, 0) / 100.0) END AS RabatEff,
    CASE WHEN n.CenaNab IS NULL THEN COALESCE(k.Nabavna, 0)
         ELSE n.CenaNab * (1 - COALESCE(n.RabatProc1, 0) / 100.0) * (1 - COALESCE(n.RabatProc2, 0) / 100.0) * (1 - COALESCE(n.RabatProc3, 0) / 100.0) END AS NetoNabavna,
    CASE WHEN n.CenaNab IS NULL THEN 'N' ELSE 'D' END AS ImaCena
FROM KatArt k LEFT JOIN SMCenArtNab n ON n.SMCenArtNabID = (SELECT m.SMCenArtNabID FROM SMCenArtNab m WHERE m.Sifra_Art = k.Sifra_Art AND m.TipRedAkc = 'R' AND m.Aktiven = 'D'
    AND date(m.Vazi_Od) <= date(@ZaDatum) AND date(m.Vazi_Do) >= date(@ZaDatum) ORDER BY m.Vazi_Od DESC LIMIT 1)
WHERE k.Sifra_Art = @Sifra_Art;
