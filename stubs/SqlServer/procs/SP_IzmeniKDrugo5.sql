-- Stand-in for SQL Server: procedure SP_IzmeniKDrugo5 (BazaKDrugo5): a changed client mark of list 5.
UPDATE KDrugo5 SET Ime_5K = @Ime WHERE Sifra_5K = @Sifra;
