-- Stand-in for SQL Server: procedure SP_IzmeniDrugo3: a changed third mark of articles (a-podel_art3).
UPDATE Drugo3 SET Ime_3 = @Ime, Tezina = @Tezina WHERE Sifra_3 = @Sifra;
