-- Stand-in for SQL Server: procedure SP_ZacuvajDrugo6: a new sixth mark of articles (a-podel_art6, BazaDrugoX list 6).
INSERT INTO Drugo6 (Sifra_6, Ime_6) VALUES (@Sifra, @Ime);
