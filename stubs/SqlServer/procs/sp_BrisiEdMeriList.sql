-- Stand-in for SQL Server: procedure sp_BrisiEdMeriList @EdMera: deletes the unit of measure.
DELETE FROM EdMeriList WHERE EdMera = @EdMera;
