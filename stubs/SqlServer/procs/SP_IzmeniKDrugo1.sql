-- Stand-in for SQL Server: procedure SP_IzmeniKDrugo1 (BazaKDrugo1): a changed client mark of list 1.
UPDATE KDrugo1 SET Ime_1K = @Ime, Kompr = @Kompr, Cena = @Cena WHERE Sifra_1K = @Sifra;
