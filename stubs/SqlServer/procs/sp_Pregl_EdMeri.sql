-- Stand-in for SQL Server: procedure sp_Pregl_EdMeri (a-edmeri, MaskEdmeri's Pregled button,
-- IzvMatic.PreglEdMeri): the units of measure (EdMeriList) with their names and descriptions, by code.
SELECT EdMera, ImeEdMera, OpisEdMera FROM EdMeriList ORDER BY EdMera;
