-- Stand-in for SQL Server: procedure SP_IzmeniTrosok4Tip (a-trosok4tip): a fourth kind of cost renamed.
UPDATE Trosok4Tip SET Ime4Tros = @Ime4Tros WHERE Sifra_4Tros = @Sifra_4Tros;
