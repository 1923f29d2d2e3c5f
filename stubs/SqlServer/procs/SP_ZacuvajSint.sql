-- Stand-in for SQL Server: procedure SP_ZacuvajSint (BazaSint, a-sint): a new synthetic account.
INSERT INTO Sint (Kto_Sint, ImeSint, ImeSint2, SImeSint, SImeSint2, Str_Kto) VALUES (@Kto_Sint, @ImeSint, @ImeSint2, @SImeSint, @SImeSint2, @Str_Kto);
