-- Stand-in for SQL Server: procedure SP_IzmeniKlas (a-klas): a class of accounts changed.
UPDATE Klas SET ImeKlasa = @ImeKlasa, ImeKlasa2 = @ImeKlasa2, SImeKlasa = @SImeKlasa, SImeKlasa2 = @SImeKlasa2, Str_Kto = @Str_Kto WHERE Kto_Klas = rtrim(@Kto_Klas);
