-- Stand-in for SQL Server: procedure SP_IzmeniOperacGr, a group of operations renamed (a-operac-gr, BazaOperacGr).
UPDATE OperacGr SET ImeOperGr = @ImeOperGr WHERE Sif_OperGr = rtrim(@Sif_OperGr);
