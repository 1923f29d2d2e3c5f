-- Stand-in for SQL Server: procedure sp_Art_VoPopis @Sifra_OE, @Datum, @Sifra_Art (a-art_vo_popis,
-- report crArtVoPopis): the lines of one article on the count sheets of a unit's count (NULL for
-- all), each with its sheet, line and counted quantity.
SELECT p.Sifra_Oe AS Sifra_OE, IFNULL(o.ImeOrg, '') AS ImeOrg, p.Datum, l.Broj AS BrojLista, l.Rbr,
       l.Sifra_art AS Sifra_Art, IFNULL(k.ImeArt, '') AS ImeArt, IFNULL(k.EdMera, '') AS EdMera, l.Popis AS Kolic
FROM LPopis l JOIN Popis p ON p.IDPopis = l.IDPopis
     LEFT JOIN KatArt k ON k.Sifra_Art = l.Sifra_art LEFT JOIN OrgEd o ON o.Sifra_OE = p.Sifra_Oe
WHERE (@Sifra_OE IS NULL OR p.Sifra_Oe = @Sifra_OE) AND (@Datum IS NULL OR date(p.Datum) = date(@Datum))
  AND (@Sifra_Art IS NULL OR l.Sifra_art = @Sifra_Art)
ORDER BY p.Datum, l.Broj, l.Rbr;
