-- Stand-in for SQL Server: procedure sp_PodigniRPopis @IDPopis: a count's processed lines with the
-- article's name (BazaRPopis).
SELECT r.Sifra_art, IFNULL(k.ImeArt, '') AS Imeart, r.Popis, r.KnigSost, r.Cena, IFNULL(r.DanCena, '') AS DanCena,
       IFNULL(r.POsn, 0) AS POsn, IFNULL(r.Sifra_Tar, '') AS Sifra_Tar, r.KontrSer, r.Sifra_Boja, r.Sifra_Velic
FROM RPopis r LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_art
WHERE r.IDPopis = @IDPopis ORDER BY r.Sifra_art;
