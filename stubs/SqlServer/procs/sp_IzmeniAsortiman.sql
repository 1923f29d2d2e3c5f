-- Stand-in for SQL Server: procedure sp_IzmeniAsortiman (a-asortiman): an assortment renamed.
UPDATE Asortiman SET Ime_Asort = @Ime_Asort WHERE Sifra_Asort = CAST(@Sifra_Asort AS INTEGER);
