-- Stand-in for SQL Server: procedure SP_PodigniStaRabNal, a work order's items with the article's
-- name and unit (BazaRabN.DodeliStavkiOdReader).
SELECT s.*, k.ImeArt AS imeart, k.EdMera AS edmera
FROM StaRabNal s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE s.RabNalID = @RabNalID ORDER BY s.SRNID;
