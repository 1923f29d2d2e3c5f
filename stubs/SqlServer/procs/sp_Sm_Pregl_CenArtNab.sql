-- Stand-in for SQL Server: procedure sp_Sm_Pregl_CenArtNab, purchase price lists of an article
-- (every article's when @Sifra_Art is NULL; all its lists when @SmCenArtNabID is 0) with the price
-- less discounts 1 to 3 in cascade (a-sm-cenartnab, print, IzvSMR.SMCenArtNab).
SELECT n.Sifra_Art, a.ImeArt, n.SMCenArtNabID AS SmCenArtNabID, n.SMCenArtNab_Ime AS SmCenArtNab_Ime, n.Vazi_Od, n.Vazi_Do,
    n.TipRedAkc, n.Aktiven, n.CenaNab, n.RabatProc1, n.RabatProc2, n.RabatProc3, n.RabatProc4, n.RabatProc5,
    ROUND(n.CenaNab * (1 - n.RabatProc1 / 100.0) * (1 - n.RabatProc2 / 100.0) * (1 - n.RabatProc3 / 100.0), 4) AS NetoNabavna
FROM SMCenArtNab n LEFT JOIN KatArt a ON a.Sifra_Art = n.Sifra_Art
WHERE (@Sifra_Art IS NULL OR n.Sifra_Art = @Sifra_Art) AND (COALESCE(@SmCenArtNabID, 0) = 0 OR n.SMCenArtNabID = @SmCenArtNabID)
ORDER BY n.Sifra_Art, n.Vazi_Od, n.SMCenArtNabID;
