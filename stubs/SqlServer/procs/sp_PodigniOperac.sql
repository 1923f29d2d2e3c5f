-- Stand-in for SQL Server: procedure sp_PodigniOperac @Sifra, @Tabela, an operation (a-operac,
-- BazaOperac); no row when the code is not stored.
-- @Tabela changes nothing: the program always names this table ('Operac').
SELECT Sif_Oper, ImeOper, Sif_OperGr FROM Operac WHERE Sif_Oper = rtrim(@Sifra);
