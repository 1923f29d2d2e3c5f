-- Stand-in for SQL Server: procedure sp_BrisiMasina, deletes a machine (a-sifr-mas, BazaMasini; table Masini).
DELETE FROM Masini WHERE Sifra_Mas = @Sifra_Mas;
