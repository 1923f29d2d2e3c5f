-- Stand-in for SQL Server: procedure sp_MatStavkiOdDevFra @DevFraID (BazaDevFra.DodeliStavkiOdReader,
-- a-devfri): a foreign-currency invoice's items from DevFraStavk with the article's name and unit
-- and the buyer's name.
SELECT s.*, s.Kolic AS kolic, s.DevCena AS devcena, s.DenCena AS dencena, k.imeart AS imeart, k.Edmera AS sedmera,
       IFNULL(s.ImeMat, '') AS imemat, IFNULL(k.tezina, 0) AS tezina, IFNULL(s.EdmSto, '') AS edmsto,
       (SELECT p.ImeKup FROM DevFra f LEFT JOIN Komint p ON p.Sifra_Kup = f.Sifra_Kup WHERE f.DevFraID = s.DevFraID) AS ImeKup,
       NULL AS LotBr, NULL AS ImeBoja, NULL AS ImeVelic
FROM DevFraStavk s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE s.DevFraID = @DevFraID ORDER BY s.RBr;
