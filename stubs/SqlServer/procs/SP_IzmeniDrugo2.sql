-- Stand-in for SQL Server: procedure SP_IzmeniDrugo2: a changed second mark (the values of
-- SP_ZacuvajDrugo2; @Sirina and @Visina only when the screen sends them).
UPDATE Drugo2 SET Ime_2 = @Ime, DodOzn2 = @DodOzn2, Sirina = COALESCE(@Sirina, Sirina), Visina = COALESCE(@Visina, Visina) WHERE Sifra_2 = @Sifra;
