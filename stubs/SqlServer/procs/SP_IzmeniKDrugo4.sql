-- Stand-in for SQL Server: procedure SP_IzmeniKDrugo4 (BazaKDrugo4): a changed client mark of list 4.
UPDATE KDrugo4 SET Ime_4K = @Ime, Denovi = @Denovi, Uces = @Uces WHERE Sifra_4K = @Sifra;
