-- Stand-in for SQL Server: procedure sp_ZacuvajAkciiProd (a-matdok with Konfig akciiprodtab, an
-- issued document's save: BazaDokr.ZacuvajAkciiProd): the document @DokrId sold @Kolic packages
-- @Sifra_Art_Paket of a promotion (signed as the document).
INSERT INTO AkciiProd (DokrID, Sifra_Art_Paket, Kolic) VALUES (@DokrId, @Sifra_Art_Paket, @Kolic);
