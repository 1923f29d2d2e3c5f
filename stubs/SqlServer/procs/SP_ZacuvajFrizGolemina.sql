-- Stand-in for SQL Server: procedure SP_ZacuvajFrizGolemina (BazaGolProdMesto, a-golprodmesto): a new size of point of sale.
INSERT INTO FrizGolemina (Sifra_Golemina, ImeGolemina) VALUES (@Sifra_Golemina, @ImeGolemina);
