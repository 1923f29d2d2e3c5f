-- Stand-in for SQL Server: procedure SP_PodigniStaRabNal, a work order's items with the article's
-- name, unit, tax code and rate (BazaRabN.DodeliStavkiOdReader; MaskDokRabNal's "od rab. nalog"
-- reads the tax too).
SELECT s.*, k.ImeArt AS imeart, k.EdMera AS edmera, k.Sifra_Tar AS Sifra_Tar, IFNULL(t.ProcOsn, 0) AS ProcOsn
FROM StaRabNal s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
WHERE s.RabNalID = @RabNalID ORDER BY s.SRNID;
