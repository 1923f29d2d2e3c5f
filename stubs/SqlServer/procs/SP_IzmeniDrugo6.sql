-- Stand-in for SQL Server: procedure SP_IzmeniDrugo6: a changed sixth mark of articles (a-podel_art6).
UPDATE Drugo6 SET Ime_6 = @Ime WHERE Sifra_6 = @Sifra;
