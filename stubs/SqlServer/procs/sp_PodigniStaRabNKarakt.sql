-- Stand-in for SQL Server: procedure sp_PodigniStaRabNKarakt @RabNalId (BazaZapPrerab.PodigniStaKarakt,
-- a-zprerab: the characteristics of a work order's items): the rows of StaRabNKarakt of that work
-- order in the order they were saved, with the article's name and the characteristic's short mark.
SELECT s.Sifra_Art, COALESCE(k.ImeArt, '') AS ImeArt, s.Sifra_Karakt, COALESCE(c.SkrOzn, '') AS SkrOzn, s.DVredn_Karakt,
       s.CVredn_Karakt, s.KontrSer, s.TokenKontr
FROM StaRabNKarakt s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Karakterist c ON c.Sifra_Karakt = s.Sifra_Karakt
WHERE s.RabNalId = @RabNalId ORDER BY s.rowid;
