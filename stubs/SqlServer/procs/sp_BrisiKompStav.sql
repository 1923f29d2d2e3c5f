-- Stand-in for SQL Server: procedure sp_BrisiKompStav, deletes the lines of a compensation before a
-- change writes them again.
DELETE FROM KompStav WHERE Broj_Komp = @Broj_komp;
