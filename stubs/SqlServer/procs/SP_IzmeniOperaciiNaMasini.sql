-- Stand-in for SQL Server: procedure SP_IzmeniOperaciiNaMasini, a stored machine operation (a-opermas, BazaOperMas) changed (OperaciiNaMasini).
UPDATE OperaciiNaMasini SET ImeOp = @ImeOp WHERE Sifra_Op = @Sifra_Op;
