-- Stand-in for SQL Server: procedure SP_IzmeniKlas (BazaKlas, a-klas): a changed account class.
UPDATE Klas SET ImeKlasa = @ImeKlasa, ImeKlasa2 = @ImeKlasa2, SImeKlasa = @SImeKlasa, SImeKlasa2 = @SImeKlasa2, Str_Kto = @Str_Kto WHERE Kto_Klas = @Kto_Klas;
