-- Stand-in for SQL Server: procedure sp_PodigniOperacGr @Sifra, @Tabela, a group of operations
-- (a-operac-gr, BazaOperacGr); no row when the code is not stored.
-- @Tabela changes nothing: the program always names this table ('OperacGr').
SELECT Sif_OperGr, ImeOperGr FROM OperacGr WHERE Sif_OperGr = rtrim(@Sifra);
