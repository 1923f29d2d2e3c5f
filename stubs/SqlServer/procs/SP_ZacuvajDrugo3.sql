-- Stand-in for SQL Server: procedure SP_ZacuvajDrugo3: a new third mark of articles (a-podel_art3, BazaDrugoX list 3: weight).
INSERT INTO Drugo3 (Sifra_3, Ime_3, Tezina) VALUES (@Sifra, @Ime, @Tezina);
