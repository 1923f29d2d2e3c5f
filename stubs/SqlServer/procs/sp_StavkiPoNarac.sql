-- Stand-in for SQL Server: procedure sp_StavkiPoNarac @Sifra_OE, @Sifra_Nar, @Broj_Nar, @Lokacija
-- (IzvMater.Naracka, the printed order of a-naracka_scan): the order's items in their order, with
-- the article's name, unit and barcode, the quantity, price, discount, tax rate and value (the
-- price with the discount, tax added when the price is without it); @Lokacija (not X) keeps only
-- the items of that location.
SELECT s.RBr AS RBr, s.Sifra_Art AS Sifra_Art, COALESCE(NULLIF(s.ImeMat, ''), k.ImeArt, '') AS ImeArt,
       COALESCE(NULLIF(s.EdMera, ''), k.EdMera, '') AS EdMera, COALESCE(k.Nom, '') AS Nom, s.Kolic AS Kolic,
       s.DokCena AS Cena, COALESCE(s.Uces, 0) AS Uces, COALESCE(s.POsn, 0) AS POsn,
       ROUND(s.Kolic * s.DokCena * (1 - COALESCE(s.Uces, 0) / 100.0)
             * CASE WHEN s.DanDokCena = 'D' THEN 1 ELSE 1 + COALESCE(s.POsn, 0) / 100.0 END, 2) AS Iznos
FROM Naracki n
JOIN StaNaracki s ON s.NarID = n.NarID
LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE n.Sifra_oe = @Sifra_OE AND n.Sifra_nar = @Sifra_Nar AND n.Broj_nar = @Broj_Nar
  AND (@Lokacija IS NULL OR @Lokacija = 'X' OR s.Lokacija = @Lokacija)
ORDER BY s.RBr;
