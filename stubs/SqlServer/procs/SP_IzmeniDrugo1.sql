-- Stand-in for SQL Server: procedure SP_IzmeniDrugo1: a changed first mark of articles (a-podel_art1).
UPDATE Drugo1 SET Ime_1 = @Ime, CenaParam = @CenaParam, CenaParam2 = @CenaParam2, Kompr = @Kompr WHERE Sifra_1 = @Sifra;
