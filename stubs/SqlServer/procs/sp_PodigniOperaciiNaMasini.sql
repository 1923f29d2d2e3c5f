-- Stand-in for SQL Server: procedure sp_PodigniOperaciiNaMasini, one machine operation (a-opermas, BazaOperMas) by its code (OperaciiNaMasini).
SELECT * FROM OperaciiNaMasini WHERE (@Sifra_Op IS NULL OR Sifra_Op = @Sifra_Op);
