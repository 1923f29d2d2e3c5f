-- Stand-in for SQL Server: procedure sp_IzmeniEdMeriList: a changed unit of measure.
UPDATE EdMeriList SET ImeEdMera = @ImeEdmera, OpisEdMera = @OpisEdmera WHERE EdMera = @Edmera;
