-- Stand-in for SQL Server: procedure SP_ZacuvajBanki (BazaBanki, a-banki): a new bank.
INSERT INTO Banki (Sifra_Ban, ImeBanka, ZiroSkaNBRM, Zabeleska, DanocenBr) VALUES (@Sifra_Ban, @ImeBanka, @ZiroSkaNBRM, @Zabeleska, @DanocenBr);
