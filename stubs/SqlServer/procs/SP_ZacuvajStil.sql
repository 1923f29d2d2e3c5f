-- Stand-in for SQL Server: procedure SP_ZacuvajStil @Sifra_Stil, @ImeStil (BazaStilovi.ParamNov,
-- a-stilovi): a new style.
INSERT INTO Stil (Sifra_Stil, ImeStil) VALUES (rtrim(@Sifra_Stil), @ImeStil);
