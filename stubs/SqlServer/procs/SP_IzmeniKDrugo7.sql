-- Stand-in for SQL Server: procedure SP_IzmeniKDrugo7 (BazaKDrugo7): a changed client mark of list 7.
UPDATE KDrugo7 SET Ime_7K = @Ime WHERE Sifra_7K = @Sifra;
