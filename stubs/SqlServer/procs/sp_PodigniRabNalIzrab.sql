-- Stand-in for SQL Server: procedure sp_PodigniRabNalIzrab @RabNalID (BazaRabN.PodigniDodatno with
-- Konfig zemjod): the work order's labour hours in the order they were saved, with the worker's
-- name from Rabotnik.
SELECT i.Sifra_Rab, COALESCE(r.ImeRab, '') AS ImeRab, i.Datum, i.Operacija, i.RabCasovi, i.CenaCas
FROM RabNalIzrab i LEFT JOIN Rabotnik r ON r.Sifra_Rab = i.Sifra_Rab
WHERE i.RabNalID = @RabNalID ORDER BY i.rowid;
