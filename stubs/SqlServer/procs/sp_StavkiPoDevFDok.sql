-- Stand-in for SQL Server: procedure sp_StavkiPoDevFDok @Sifra_OE, @Broj_DevF, @Sifra_Dok
-- [, @Sifra_Kup], the items of one foreign-currency invoice to print (IzvMater.DevFra): article,
-- name, unit, quantity, the price in the currency and the line amount less the discount.
SELECT s.RBr, s.Sifra_Art, IFNULL(NULLIF(s.ImeMat, ''), k.ImeArt) AS ImeArt, k.EdMera AS SEdMera, s.Kolic, s.DevCena, IFNULL(s.Uces, 0) AS Uces,
       ROUND(s.Kolic * s.DevCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS DevIznos, IFNULL(k.Tezina, 0) AS Tezina
FROM DevFraStavk s JOIN DevFra f ON f.DevFraID = s.DevFraID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE f.Sifra_oe = @Sifra_OE AND f.Broj_DevF = @Broj_DevF AND f.Sifra_dok = @Sifra_Dok
  AND (@Sifra_Kup IS NULL OR f.Sifra_Kup = @Sifra_Kup)
ORDER BY s.RBr;
