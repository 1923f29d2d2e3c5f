-- Stand-in for SQL Server: procedure SP_ZacuvajDrugo1: a new first mark of articles (a-podel_art1, BazaDrugoX list 1: price parameters, Kompr).
INSERT INTO Drugo1 (Sifra_1, Ime_1, CenaParam, CenaParam2, Kompr) VALUES (@Sifra, @Ime, @CenaParam, @CenaParam2, @Kompr);
