-- Stand-in for SQL Server: procedure SP_ZacuvajFormulaDef (BazaFormulaDef.ParamOpst, a-formuladef):
-- a new price formula with its rounding.
INSERT INTO FormulaDef (Sifra_Formula, Ime_Formula, Formula1, DaliZaok, BrDecimali) VALUES (@Sifra_Formula, @Ime_Formula, @Formula1, @DaliZaok, @BrDecimali);
