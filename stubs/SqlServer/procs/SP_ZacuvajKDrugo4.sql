-- Stand-in for SQL Server: procedure SP_ZacuvajKDrugo4 (BazaKDrugo4): a new client mark of list 4.
INSERT INTO KDrugo4 (Sifra_4K, Ime_4K, Denovi, Uces) VALUES (@Sifra, @Ime, @Denovi, @Uces);
