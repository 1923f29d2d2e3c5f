-- Stand-in for SQL Server: procedure SP_IzmeniFormulaDef: a changed price formula (the values of
-- SP_ZacuvajFormulaDef).
UPDATE FormulaDef SET Ime_Formula = @Ime_Formula, Formula1 = @Formula1, DaliZaok = @DaliZaok, BrDecimali = @BrDecimali WHERE Sifra_Formula = @Sifra_Formula;
