-- Stand-in for SQL Server: procedure sp_BrisiOblast (a-oblast): an area removed.
DELETE FROM Oblast WHERE Sifra_Oblast = CAST(@Sifra_Oblast AS INTEGER);
