-- Stand-in for SQL Server: procedure sp_ZacuvajAkciiProd @DokrId, @Sifra_Art_Paket, @Kolic
-- (BazaDokr.ZacuvajAkciiProd, a-matdok with Konfig akciiprodtab: an invoice with packages saved):
-- how many of the package the document sold (AkciiProd).
INSERT INTO AkciiProd (DokrId, Sifra_Art_Paket, Kolic) VALUES (@DokrId, rtrim(@Sifra_Art_Paket), @Kolic);
