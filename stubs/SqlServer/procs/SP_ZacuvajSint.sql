-- Stand-in for SQL Server: procedure SP_ZacuvajSint (BazaSint, a-sint under a-sm-drgpom): a new synthetic
-- account with its names and short names.
INSERT INTO Sint (Kto_Sint, ImeSint, ImeSint2, SImeSint, SImeSint2, Str_Kto) VALUES (rtrim(@Kto_Sint), @ImeSint, @ImeSint2, @SImeSint, @SImeSint2, @Str_Kto);
