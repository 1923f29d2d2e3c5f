-- Stand-in for SQL Server: procedure sp_BrisiElekLabeli, deletes an article's electronic label in a
-- unit (a-vnes-labeli, BazaElekLabeli; table ElekLabeli).
DELETE FROM ElekLabeli WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Art = @Sifra_art;
