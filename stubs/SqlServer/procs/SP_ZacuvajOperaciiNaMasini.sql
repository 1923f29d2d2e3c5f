-- Stand-in for SQL Server: procedure SP_ZacuvajOperaciiNaMasini, a new machine operation (a-opermas, BazaOperMas; table OperaciiNaMasini).
INSERT INTO OperaciiNaMasini (Sifra_Op, ImeOp) VALUES (@Sifra_Op, @ImeOp);
