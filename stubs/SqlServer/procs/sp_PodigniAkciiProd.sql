-- Stand-in for SQL Server: procedure sp_PodigniAkciiProd @DokrID (BazaDokr.PodigniAkciiProd,
-- a-matdok with Konfig akciiprodtab: a document reopened): the packages it sold (AkciiProd).
SELECT Sifra_Art_Paket, Kolic FROM AkciiProd WHERE DokrId = @DokrID ORDER BY rowid;
