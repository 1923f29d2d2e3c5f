-- Stand-in for SQL Server: procedure SP_ZacuvajDrugo2 @Sifra, @Ime, @DodOzn2 (@Sirina, @Visina):
-- a new second mark of articles (brand, BazaDrugo).
INSERT INTO Drugo2 (Sifra_2, Ime_2, DodOzn2, Sirina, Visina) VALUES (@Sifra, @Ime, @DodOzn2, @Sirina, @Visina);
