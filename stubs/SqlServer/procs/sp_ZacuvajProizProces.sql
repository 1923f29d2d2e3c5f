-- Stand-in for SQL Server: procedure sp_ZacuvajProizProces, a new production process (a-proizproces, BazaProizProces).
INSERT INTO ProizProces (Sifra_PProces, Ime_PProces) VALUES (@Sifra_PProces, @Ime_PProces);
