-- Stand-in for SQL Server: procedure SP_BrisiSmeni, a shift deleted (a-smeni, BazaSmeni).
DELETE FROM Smeni WHERE Sifra_Smena = @Sifra_Smena;
