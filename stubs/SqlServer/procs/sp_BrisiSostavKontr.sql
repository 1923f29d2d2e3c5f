-- Stand-in for SQL Server: procedure sp_BrisiSostavKontr, deletes one recipe of an article
-- (BazaSostavKontr before saving the rows again, and its delete).
DELETE FROM SostavKontr WHERE Sifra_Art = @Sifra_Art AND KontrSer = @KontrSer;
