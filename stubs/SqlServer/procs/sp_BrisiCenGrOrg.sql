-- Stand-in for SQL Server: procedure sp_BrisiCenGrOrg (BazaCenGrOrg, before its prices are saved
-- again): all of the article's prices per group of organizational units.
DELETE FROM CenGrOrg WHERE Sifra_Art = rtrim(@Sifra_art);
