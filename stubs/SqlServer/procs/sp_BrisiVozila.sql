-- Stand-in for SQL Server: procedure sp_BrisiVozila, a vehicle's columns deleted with it (a-vozila).
DELETE FROM Vozila WHERE Sifra_Art = @Sifra_Art;
