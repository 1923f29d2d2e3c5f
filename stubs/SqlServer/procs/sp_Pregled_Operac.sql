-- Stand-in for SQL Server: procedure sp_Pregled_Operac (a-operac, MaskOperac's Pregled button,
-- IzvMatic.PreglOperac): the operations (Operac) with their group (OperacGr), by code.
SELECT o.Sif_Oper, o.ImeOper, o.Sif_OperGr, COALESCE(g.ImeOperGr, '') AS ImeOperGr
FROM Operac o
LEFT JOIN OperacGr g ON g.Sif_OperGr = o.Sif_OperGr
ORDER BY o.Sif_Oper;
