-- Stand-in for SQL Server: procedure SP_IzmeniKDrugo6 (BazaKDrugo6): a changed client mark of list 6.
UPDATE KDrugo6 SET Ime_6K = @Ime WHERE Sifra_6K = @Sifra;
