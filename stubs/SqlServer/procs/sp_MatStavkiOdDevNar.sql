-- Stand-in for SQL Server: procedure sp_MatStavkiOdDevNar @DevNarId (BazaDevNar.DodeliStavkiOdReader,
-- a-devnar): a foreign-currency order's items from DevNarStavk with the article's name and unit.
SELECT s.*, k.imeart AS imeart, k.Edmera AS sedmera, IFNULL(s.ImeMat, '') AS imemat, IFNULL(k.tezina, 0) AS tezina, '' AS edmsto,
       '' AS dalivoizjava, NULL AS Ozn_Dekl, 0 AS Paleti, NULL AS Sifra_Boja, NULL AS Sifra_Velic
FROM DevNarStavk s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE s.DevNarId = @DevNarId ORDER BY s.RBr;
