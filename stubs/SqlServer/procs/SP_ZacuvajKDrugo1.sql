-- Stand-in for SQL Server: procedure SP_ZacuvajKDrugo1 (BazaKDrugo1): a new client mark of list 1.
INSERT INTO KDrugo1 (Sifra_1K, Ime_1K, Kompr, Cena) VALUES (@Sifra, @Ime, @Kompr, @Cena);
