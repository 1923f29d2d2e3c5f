-- Stand-in for SQL Server: procedure SP_BrisiKompenz, deletes a compensation with its lines.
DELETE FROM KompStav WHERE Broj_Komp = @Broj_komp;
DELETE FROM Kompenz WHERE Broj_Komp = @Broj_komp;
