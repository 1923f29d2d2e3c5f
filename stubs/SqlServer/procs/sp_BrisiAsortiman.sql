-- Stand-in for SQL Server: procedure sp_BrisiAsortiman (a-asortiman): an assortment removed.
DELETE FROM Asortiman WHERE Sifra_Asort = CAST(@Sifra_Asort AS INTEGER);
