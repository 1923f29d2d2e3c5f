-- Stand-in for SQL Server: procedure sp_PodigniEdMeriList @EdMera: the stored unit of measure.
SELECT EdMera, ImeEdMera, OpisEdMera FROM EdMeriList WHERE EdMera = @EdMera;
