-- Stand-in for SQL Server: procedure sp_stavr_prom_art_n_nab, the turnover by article at purchase
-- prices (a-promart "Po nabceni" with Konfig PrikNabCIzl D, IzvMater.PromArt): per article with items
-- in the unit (@Sifra_OE, or the list @KoiOE) up to @Datum_Dok_Do, the stock before @Datum_Dok_Od
-- (PocSost), inputs and outputs in the period, the end stock, and their values at each item's
-- purchase price (Stavr.NabCena), with the item's tax when @SoDDV is 'D'. Filters: article range,
-- client, group, subgroup, location and the list of document types @TipDok.
SELECT a.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera, p.Sifra_gr AS Sifra_Gr, a.Sifra_Podg AS Sifra_Podg, p.Ime_Podg,
       SUM(CASE WHEN x.Pred THEN x.Kol ELSE 0 END) AS PocSost,
       SUM(CASE WHEN NOT x.Pred AND x.VlIzl = 'V' THEN x.Kolic ELSE 0 END) AS Vlez,
       SUM(CASE WHEN NOT x.Pred AND x.VlIzl = 'I' THEN x.Kolic ELSE 0 END) AS Izlez,
       SUM(x.Kol) AS KrajSost,
       ROUND(SUM(CASE WHEN x.Pred THEN x.Kol * x.Cena ELSE 0 END), 2) AS PocVr,
       ROUND(SUM(CASE WHEN NOT x.Pred AND x.VlIzl = 'V' THEN x.Kolic * x.Cena ELSE 0 END), 2) AS Vr_Vlez,
       ROUND(SUM(CASE WHEN NOT x.Pred AND x.VlIzl = 'I' THEN x.Kolic * x.Cena ELSE 0 END), 2) AS Vr_Izlez,
       ROUND(SUM(x.Kol * x.Cena), 2) AS KrajVr
FROM (SELECT s.Sifra_Art, s.VlIzl, s.Kolic, CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END AS Kol,
             @Datum_Dok_Od IS NOT NULL AND s.Datum_Dok < date(@Datum_Dok_Od) AS Pred,
             IFNULL(s.NabCena, 0) * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END AS Cena
      FROM Stavr s
      WHERE (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || s.Sifra_OE || ',%')
        AND (@Datum_Dok_Do IS NULL OR s.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
        AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
        AND (@TipDok IS NULL OR ',' || @TipDok || ',' LIKE '%,' || s.Sifra_Dok || ',%')) x
JOIN KatArt a ON a.Sifra_Art = x.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija)
GROUP BY a.Sifra_Art
ORDER BY a.Sifra_Art;
