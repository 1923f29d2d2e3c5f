-- Stand-in for SQL Server: procedure SP_IzmeniDrugo5: a changed fifth mark of articles (a-podel_art5).
UPDATE Drugo5 SET Ime_5 = @Ime WHERE Sifra_5 = @Sifra;
