-- Stand-in for SQL Server: procedure SP_IzmeniDrugo7: a changed seventh mark of articles (a-podel_art7).
UPDATE Drugo7 SET Ime_7 = @Ime, FormulaP = @FormulaP WHERE Sifra_7 = @Sifra;
