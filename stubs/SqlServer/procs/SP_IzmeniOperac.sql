-- Stand-in for SQL Server: procedure SP_IzmeniOperac, an operation changed (a-operac, BazaOperac).
UPDATE Operac SET ImeOper = @ImeOper, Sif_OperGr = @Sif_OperGr WHERE Sif_Oper = rtrim(@Sif_Oper);
