-- Stand-in for SQL Server: procedure sp_BrisiLinii, deletes a production line (a-sifr-linii, BazaLinii; table Linii).
DELETE FROM Linii WHERE Sifra_Linija = @Sifra_Linija;
