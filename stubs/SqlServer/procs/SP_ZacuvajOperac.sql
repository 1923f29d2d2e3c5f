-- Stand-in for SQL Server: procedure SP_ZacuvajOperac, a new operation (a-operac, BazaOperac).
INSERT INTO Operac (Sif_Oper, ImeOper, Sif_OperGr) VALUES (rtrim(@Sif_Oper), @ImeOper, @Sif_OperGr);
