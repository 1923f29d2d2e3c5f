-- Stand-in for SQL Server: procedure sp_PodigniProizProces, a production process by its number
-- (a-proizproces, BazaProizProces); no row when it is not stored.
SELECT Sifra_PProces, Ime_PProces FROM ProizProces WHERE Sifra_PProces = @Sifra_PProces;
