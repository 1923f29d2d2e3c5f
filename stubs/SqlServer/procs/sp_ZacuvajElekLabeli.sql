-- Stand-in for SQL Server: procedure sp_ZacuvajElekLabeli, a new electronic label of an article in a
-- unit (a-vnes-labeli, BazaElekLabeli; table ElekLabeli).
INSERT INTO ElekLabeli (Sifra_OE, Sifra_Art, AdrTaggy) VALUES (CAST(@Sifra_OE AS INTEGER), @Sifra_art, @IDLabela);
