-- Stand-in for SQL Server: procedure SP_BrisiOperaciiNaMasini, deletes a machine operation (a-opermas, BazaOperMas; table OperaciiNaMasini).
DELETE FROM OperaciiNaMasini WHERE Sifra_Op = @Sifra_Op;
