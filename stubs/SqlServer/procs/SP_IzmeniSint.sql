-- Stand-in for SQL Server: procedure SP_IzmeniSint (a-sint): a synthetic account changed.
UPDATE Sint SET ImeSint = @ImeSint, ImeSint2 = @ImeSint2, SImeSint = @SImeSint, SImeSint2 = @SImeSint2, Str_Kto = @Str_Kto WHERE Kto_Sint = rtrim(@Kto_Sint);
