-- Stand-in for SQL Server: procedure SP_ZacuvajKDrugo6 (BazaKDrugo6): a new client mark of list 6.
INSERT INTO KDrugo6 (Sifra_6K, Ime_6K) VALUES (@Sifra, @Ime);
