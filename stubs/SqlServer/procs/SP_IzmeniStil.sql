-- Stand-in for SQL Server: procedure SP_IzmeniStil @Sifra_Stil, @ImeStil (BazaStilovi.ParamIzm,
-- a-stilovi): the new name of the style of that code.
UPDATE Stil SET ImeStil = @ImeStil WHERE Sifra_Stil = rtrim(@Sifra_Stil);
