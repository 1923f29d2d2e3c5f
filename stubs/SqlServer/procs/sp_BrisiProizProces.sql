-- Stand-in for SQL Server: procedure sp_BrisiProizProces @Sifra_PProces, a production process
-- deleted (a-proizproces, BazaProizProces).
DELETE FROM ProizProces WHERE Sifra_PProces = @Sifra_PProces;
