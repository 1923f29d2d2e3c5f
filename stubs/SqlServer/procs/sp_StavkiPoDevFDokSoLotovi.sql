-- Stand-in for SQL Server: procedure sp_StavkiPoDevFDokSoLotovi @Sifra_OE, @Broj_DevF, @Sifra_Dok
-- [, @Sifra_Kup], the items of one foreign-currency invoice for its packing list and specification
-- (a-pec_dev_fra "Pak lista" / "Specif", IzvMater.DevFra): per item its lot (the item's control
-- series, DevFraStavk.KontrSer), name, unit, quantity, price and amount in the currency, net and gross
-- weight (the article's Tezina and BTezina a unit) and pallets.
SELECT s.RBr, s.Sifra_Art, IFNULL(NULLIF(s.ImeMat, ''), k.ImeArt) AS ImeArt, k.EdMera AS SEdMera, IFNULL(s.KontrSer, '') AS LotBr,
       s.Kolic, s.DevCena, IFNULL(s.Uces, 0) AS Uces, ROUND(s.Kolic * s.DevCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS DevIznos,
       ROUND(s.Kolic * IFNULL(k.Tezina, 0), 3) AS Neto, ROUND(s.Kolic * IFNULL(NULLIF(k.BTezina, 0), k.Tezina), 3) AS Bruto,
       IFNULL(s.Paleti, '') AS Paleti, IFNULL(k.CarBroj, '') AS CarBroj
FROM DevFraStavk s JOIN DevFra f ON f.DevFraID = s.DevFraID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE f.Sifra_oe = @Sifra_OE AND f.Broj_DevF = @Broj_DevF AND f.Sifra_dok = @Sifra_Dok
  AND (@Sifra_Kup IS NULL OR f.Sifra_Kup = @Sifra_Kup)
ORDER BY s.RBr;
