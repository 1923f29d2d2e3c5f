-- Stand-in for SQL Server: procedure SP_IzmeniKDrugo3 (BazaKDrugo3): a changed client mark of list 3.
UPDATE KDrugo3 SET Ime_3K = @Ime WHERE Sifra_3K = @Sifra;
