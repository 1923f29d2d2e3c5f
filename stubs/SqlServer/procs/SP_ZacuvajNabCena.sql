-- Stand-in for SQL Server: procedure SP_ZacuvajNabCena (BazaCenGrOrg): the article's purchase price.
UPDATE KatArt SET Nabavna = @Nabavna WHERE Sifra_Art = rtrim(@Sifra_Art);
