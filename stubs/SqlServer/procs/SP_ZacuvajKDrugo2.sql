-- Stand-in for SQL Server: procedure SP_ZacuvajKDrugo2 (BazaKDrugo2): a new client mark of list 2.
INSERT INTO KDrugo2 (Sifra_2K, Ime_2K, SlobRabat) VALUES (@Sifra, @Ime, @SlobRabat);
