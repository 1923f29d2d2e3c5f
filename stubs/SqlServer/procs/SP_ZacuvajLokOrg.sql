-- Stand-in for SQL Server: procedure SP_ZacuvajLokOrg (a-lokorg): a new location of sale.
INSERT INTO LokOrg (Sifra_LokOrg, ImeLokOrg, GrpLokOrg) VALUES (CAST(@Sifra_LokOrg AS INTEGER), @ImeLokOrg, @GrpLokOrg);
