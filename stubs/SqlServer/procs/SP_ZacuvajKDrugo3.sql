-- Stand-in for SQL Server: procedure SP_ZacuvajKDrugo3 (BazaKDrugo3): a new client mark of list 3.
INSERT INTO KDrugo3 (Sifra_3K, Ime_3K) VALUES (@Sifra, @Ime);
