-- Stand-in for SQL Server: procedure SP_ZacuvajDrugo4: a new fourth mark of articles (a-podel_art4, BazaDrugoX list 4: a message).
INSERT INTO Drugo4 (Sifra_4, Ime_4, Poraka) VALUES (@Sifra, @Ime, @Poraka);
