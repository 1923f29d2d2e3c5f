-- Stand-in for SQL Server: procedure sp_BrisiSostav, deletes an article's bill of material (BazaSostav
-- before saving the rows again, and its delete).
DELETE FROM Sostav WHERE Sifra_Art = @Sifra_Art;
