-- Stand-in for SQL Server: procedure SP_IzmeniKDrugo2 (BazaKDrugo2): a changed client mark of list 2.
UPDATE KDrugo2 SET Ime_2K = @Ime, SlobRabat = @SlobRabat WHERE Sifra_2K = @Sifra;
