-- Stand-in for SQL Server: procedure sp_PodigniMasina, one machine (a-sifr-mas, BazaMasini) by its code (Masini).
SELECT * FROM Masini WHERE (@Sifra_Mas IS NULL OR Sifra_Mas = @Sifra_Mas);
