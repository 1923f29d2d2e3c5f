-- Stand-in for SQL Server: procedure SP_ZacuvajCenKartKor (BazaCenKartKor, a-cenkartkor): one article's price on the level.
INSERT INTO CenKartKor (Sifra_CeniKartKor, Sifra_art, Cena, Popust) VALUES (@Sifra_CeniKartKor, @Sifra_art, @Cena, @Popust);
