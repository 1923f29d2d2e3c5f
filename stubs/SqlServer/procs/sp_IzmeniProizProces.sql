-- Stand-in for SQL Server: procedure sp_IzmeniProizProces, a production process renamed (a-proizproces, BazaProizProces).
UPDATE ProizProces SET Ime_PProces = @Ime_PProces WHERE Sifra_PProces = @Sifra_PProces;
