-- Stand-in for SQL Server: procedure sp_ZacuvajAkcijaPromoSta, one article of a promotion: the
-- base article, its package (NULL when none), quantity, price and discount (BazaAkciiPromo.DodatnoNov).
INSERT INTO AkciiPromoSta (Ozn_Akcija, Sifra_Art_Osnoven, Sifra_Art_Paket, Kolicina, Cena, Rabat)
VALUES (rtrim(@Ozn_Akcija), rtrim(@Sifra_Art_Osnoven), rtrim(@Sifra_Art_Paket), COALESCE(@Kolicina, 0), COALESCE(@Cena, 0), COALESCE(@Rabat, 0));
