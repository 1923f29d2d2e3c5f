-- Stand-in for SQL Server: procedure sp_ZacuvajLinii, a new production line (a-sifr-linii, BazaLinii; table Linii).
INSERT INTO Linii (Sifra_Linija, ImeLinija) VALUES (@Sifra_Linija, @ImeLinija);
