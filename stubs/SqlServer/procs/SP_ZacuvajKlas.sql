-- Stand-in for SQL Server: procedure SP_ZacuvajKlas (BazaKlas, a-klas under a-sm-drgpom): a new class of the
-- chart of accounts with its names and short names.
INSERT INTO Klas (Kto_Klas, ImeKlasa, ImeKlasa2, SImeKlasa, SImeKlasa2, Str_Kto) VALUES (rtrim(@Kto_Klas), @ImeKlasa, @ImeKlasa2, @SImeKlasa, @SImeKlasa2, @Str_Kto);
