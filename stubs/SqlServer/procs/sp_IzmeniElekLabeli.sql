-- Stand-in for SQL Server: procedure sp_IzmeniElekLabeli, a stored electronic label changed
-- (a-vnes-labeli, BazaElekLabeli; table ElekLabeli).
UPDATE ElekLabeli SET AdrTaggy = @IDLabela WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Art = @Sifra_art;
