-- Stand-in for SQL Server: procedure sp_PodigniAdrTaggy, the electronic label of article @Sifra_art
-- in unit @Sifra_OE (a-vnes-labeli, BazaElekLabeli reads AdrTaggy).
SELECT Sifra_OE, Sifra_Art, AdrTaggy FROM ElekLabeli WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Art = @Sifra_art;
