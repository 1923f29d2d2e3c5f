-- Stand-in for SQL Server: procedure SP_ZacuvajKlas (BazaKlas, a-klas): a new account class.
INSERT INTO Klas (Kto_Klas, ImeKlasa, ImeKlasa2, SImeKlasa, SImeKlasa2, Str_Kto) VALUES (@Kto_Klas, @ImeKlasa, @ImeKlasa2, @SImeKlasa, @SImeKlasa2, @Str_Kto);
