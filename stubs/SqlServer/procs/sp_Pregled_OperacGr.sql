-- Stand-in for SQL Server: procedure sp_Pregled_OperacGr (a-operac-gr, MaskOperacGr's Pregled button,
-- IzvMatic.PreglOperacGr): the groups of operations (OperacGr) with how many operations (Operac) each
-- holds, by code.
SELECT g.Sif_OperGr, g.ImeOperGr, (SELECT COUNT(*) FROM Operac o WHERE o.Sif_OperGr = g.Sif_OperGr) AS BrOperacii
FROM OperacGr g
ORDER BY g.Sif_OperGr;
