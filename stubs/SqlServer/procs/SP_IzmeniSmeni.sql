-- Stand-in for SQL Server: procedure SP_IzmeniSmeni, a changed shift (a-smeni, BazaSmeni).
UPDATE Smeni SET Ime_Smena = @Ime_Smena, Aktivna = @Aktivna WHERE Sifra_Smena = @Sifra_Smena;
