-- Stand-in for SQL Server: procedure SP_BrisiStil @Sifra_Stil (BazaStilovi.ParamBrisi, a-stilovi):
-- deletes the style of that code.
DELETE FROM Stil WHERE Sifra_Stil = rtrim(@Sifra_Stil);
