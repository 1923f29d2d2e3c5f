-- Stand-in for SQL Server: procedure SP_BrisiLokOrg (a-lokorg): a location of sale removed.
DELETE FROM LokOrg WHERE Sifra_LokOrg = CAST(@Sifra_LokOrg AS INTEGER);
