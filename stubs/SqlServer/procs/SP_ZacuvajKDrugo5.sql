-- Stand-in for SQL Server: procedure SP_ZacuvajKDrugo5 (BazaKDrugo5): a new client mark of list 5.
INSERT INTO KDrugo5 (Sifra_5K, Ime_5K) VALUES (@Sifra, @Ime);
