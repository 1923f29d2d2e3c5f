-- Stand-in for SQL Server: procedure sp_Pregled_LPopisArt @Sifra_OE, @Datum, @BrojLista, @SoCeni,
-- @ZbirKolic: the counted lines of the count sheets (report crArtPopis), each filter NULL for
-- all; @ZbirKolic 'D' sums each article's quantity over the sheets; @SoCeni 'D' with the
-- article's price and the value.
SELECT p.Sifra_Oe AS Sifra_OE, IFNULL(o.Imeorg, '') AS ImeOrg, p.Datum, CASE WHEN @ZbirKolic = 'D' THEN 0 ELSE l.Broj END AS BrojLista,
       l.Sifra_art AS Sifra_Art, IFNULL(k.ImeArt, '') AS ImeArt, IFNULL(k.EdMera, '') AS EdMera, SUM(l.Popis) AS Kolic,
       CASE WHEN @SoCeni = 'D' THEN IFNULL(k.Cena, 0) ELSE 0 END AS Cena, CASE WHEN @SoCeni = 'D' THEN SUM(l.Popis) * IFNULL(k.Cena, 0) ELSE 0 END AS Iznos
FROM LPopis l JOIN Popis p ON p.IDPopis = l.IDPopis
     LEFT JOIN KatArt k ON k.Sifra_Art = l.Sifra_art LEFT JOIN OrgEd o ON o.Sifra_oe = p.Sifra_Oe
WHERE (@Sifra_OE IS NULL OR p.Sifra_Oe = @Sifra_OE) AND (@Datum IS NULL OR date(p.Datum) = date(@Datum))
  AND (@BrojLista IS NULL OR l.Broj = @BrojLista)
GROUP BY p.IDPopis, CASE WHEN @ZbirKolic = 'D' THEN 0 ELSE l.Broj END, l.Sifra_art, CASE WHEN @ZbirKolic = 'D' THEN 0 ELSE l.rowid END
ORDER BY p.IDPopis, BrojLista, MIN(l.Rbr), l.Sifra_art;
