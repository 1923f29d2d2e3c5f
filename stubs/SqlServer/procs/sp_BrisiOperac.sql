-- Stand-in for SQL Server: procedure sp_BrisiOperac @Sifra, @Tabela, an operation deleted (a-operac,
-- BazaOperac.ParamBrisi). The program sends @Tabela 'OperacGr' (its groups' table); the procedure
-- of this name deletes the operation @Sifra.
DELETE FROM Operac WHERE Sif_Oper = rtrim(@Sifra);
