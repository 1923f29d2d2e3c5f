-- Stand-in for SQL Server: procedure SP_ZacuvajKDrugo7 (BazaKDrugo7): a new client mark of list 7.
INSERT INTO KDrugo7 (Sifra_7K, Ime_7K) VALUES (@Sifra, @Ime);
