-- Stand-in for SQL Server: procedure SP_IzmeniBanki (BazaBanki, a-banki): a changed bank.
UPDATE Banki SET ImeBanka = @ImeBanka, ZiroSkaNBRM = @ZiroSkaNBRM, Zabeleska = @Zabeleska, DanocenBr = @DanocenBr WHERE Sifra_Ban = @Sifra_Ban;
