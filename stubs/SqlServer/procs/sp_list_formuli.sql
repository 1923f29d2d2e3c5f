-- Stand-in for SQL Server: procedure sp_list_formuli (a-formuladef, the Pregled button:
-- IzvEdnost.PregFormulaDef): every formula (FormulaDef) with its name, text and rounding.
SELECT Sifra_Formula, Ime_Formula, Formula1, DaliZaok, BrDecimali FROM FormulaDef ORDER BY Sifra_Formula;
