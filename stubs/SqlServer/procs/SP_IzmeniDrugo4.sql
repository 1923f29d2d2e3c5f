-- Stand-in for SQL Server: procedure SP_IzmeniDrugo4: a changed fourth mark of articles (a-podel_art4).
UPDATE Drugo4 SET Ime_4 = @Ime, Poraka = @Poraka WHERE Sifra_4 = @Sifra;
