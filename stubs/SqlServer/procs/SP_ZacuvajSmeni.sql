-- Stand-in for SQL Server: procedure SP_ZacuvajSmeni, a new shift (a-smeni, BazaSmeni).
INSERT INTO Smeni (Sifra_Smena, Ime_Smena, Aktivna) VALUES (@Sifra_Smena, @Ime_Smena, @Aktivna);
