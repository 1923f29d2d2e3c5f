-- Stand-in for SQL Server: procedure sp_ZacuvajOptZalPoOe (BazaOptZalOe, a-optzal_oe): the stock
-- levels of an article in one unit (the screen deletes the article's rows first).
INSERT INTO OptZalPoOe (Sifra_Art, Sifra_OE, Dozvoleno, MinZal, MaxZal, OptZal, MustStock)
VALUES (@Sifra_Art, @Sifra_OE, @Dozvoleno, @MinZal, @MaxZal, @OptZal, @MustStock);
