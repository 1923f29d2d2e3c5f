-- Stand-in for SQL Server: procedure SP_PodigniVozila, the vehicle columns of an article (a-vozila,
-- BazaVozila.SmestiVoz reads the first row; none: the article is not yet a vehicle).
SELECT * FROM Vozila WHERE Sifra_Art = @Sifra_Art;
