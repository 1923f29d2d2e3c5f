-- Stand-in for SQL Server: procedure sp_PodigniLPopis @IDPopis, @Broj, the lines of one count
-- sheet with each article's name, unit and price (KatArt).
SELECT l.IDPopis, l.Broj, l.Sifra_art, IFNULL(k.ImeArt, '') AS Imeart, l.Popis, IFNULL(k.Cena, 0) AS Cena, IFNULL(k.EdMera, '') AS EdMera,
       l.KontrSer, '' AS RokKontrDali, l.Sifra_Boja, '' AS ImeBoja, l.Sifra_Velic, '' AS ImeVelic
FROM LPopis l LEFT JOIN KatArt k ON k.Sifra_Art = l.Sifra_art
WHERE l.IDPopis = @IDPopis AND l.Broj = @Broj
ORDER BY l.Rbr, l.rowid;
