-- Stand-in for SQL Server: procedure sp_BrisiProizFazi, a production phase deleted (a-proizfazi).
DELETE FROM ProizFazi WHERE Sifra_PFaza = @Sifra_PFaza;
