-- Stand-in for SQL Server: procedure SP_ZacuvajDrugo5: a new fifth mark of articles (a-podel_art5, BazaDrugoX list 5).
INSERT INTO Drugo5 (Sifra_5, Ime_5) VALUES (@Sifra, @Ime);
