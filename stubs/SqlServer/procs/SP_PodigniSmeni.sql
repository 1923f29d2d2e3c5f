-- Stand-in for SQL Server: procedure SP_PodigniSmeni, one shift by its code (a-smeni, BazaSmeni).
SELECT Sifra_Smena, Ime_Smena, Aktivna FROM Smeni WHERE Sifra_Smena = @Sifra_Smena OR Sifra_Smena = LTRIM(@Sifra_Smena, '0');
