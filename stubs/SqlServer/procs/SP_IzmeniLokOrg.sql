-- Stand-in for SQL Server: procedure SP_IzmeniLokOrg (a-lokorg): a location of sale changed.
UPDATE LokOrg SET ImeLokOrg = @ImeLokOrg, GrpLokOrg = @GrpLokOrg WHERE Sifra_LokOrg = CAST(@Sifra_LokOrg AS INTEGER);
