-- Stand-in for SQL Server: procedure SP_IzmeniFrizGolemina (BazaGolProdMesto, a-golprodmesto): a renamed size of point of sale.
UPDATE FrizGolemina SET ImeGolemina = @ImeGolemina WHERE Sifra_Golemina = @Sifra_Golemina;
