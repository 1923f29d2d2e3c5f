-- Stand-in for SQL Server: procedure sp_StavkiPoDevNar @Sifra_OE, @Broj_DevN, @Sifra_Nar, the
-- items of one foreign-currency order to print as a pro-forma (IzvMater.DevProFakt): article,
-- name, unit, quantity, the price in the currency and the line amount less the discount.
SELECT s.RBr, s.Sifra_Art, IFNULL(NULLIF(s.ImeMat, ''), k.ImeArt) AS ImeArt, k.EdMera AS SEdMera, s.Kolic, s.DevCena, IFNULL(s.Uces, 0) AS Uces,
       ROUND(s.Kolic * s.DevCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS DevIznos, IFNULL(k.Tezina, 0) AS Tezina
FROM DevNarStavk s JOIN DevNar n ON n.DevNarId = s.DevNarId LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE n.Sifra_oe = @Sifra_OE AND n.Broj_DevN = @Broj_DevN AND n.Sifra_Nar = @Sifra_Nar
ORDER BY s.RBr;
